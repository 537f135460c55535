Namespace eBook.DataLayer

    ''' <summary>
    ''' One step of a dashboard's operation list (a row of the table its NomRep20 names, with an Id
    ''' column that orders the steps): the operation code (Oper1), the level path or snapshot name
    ''' it reads (CNivelD, Departamento), the base of its ratios (C100, D100), the snapshot it
    ''' stores (nVar) and what its printed row shows.
    ''' </summary>
    Public Class CLS_DashBoardOperationConfig
        Public Property Oper1 As String = String.Empty
        Public Property Print_Row As Boolean
        Public Property Encabezado As String = String.Empty
        Public Property CNivelD As String = String.Empty
        Public Property Departamento As String = String.Empty
        Public Property C100 As String = String.Empty
        Public Property D100 As String = String.Empty
        Public Property Anexo As String = String.Empty
        Public Property nVar As Integer
        Public Property CampoCrystal1 As String = String.Empty
        Public Property CampoCrystal2 As String = String.Empty
        Public Property CampoCrystal3 As String = String.Empty
        Public Property CuentaContable As String = String.Empty
    End Class

End Namespace
