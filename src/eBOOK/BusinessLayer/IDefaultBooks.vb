Namespace eBook.BusinessLayer

    ''' <summary>
    ''' What an add-on (satellite) assembly offers to install its books: its identity and the
    ''' books it declares.
    ''' </summary>
    Public Interface IDefaultBooks
        Function GetAssemblyName() As String
        Function GetAssemblyDescription() As String
        Function GetAssemblyIcon() As System.Drawing.Image
        Function GetAssemblyUrl() As String
        Function ExecuteAssemblyBookStructure() As Integer
        Function UnInstallSatellite(ByVal ProjectId As Integer) As Boolean
        Function GetDefaultBookStruct() As List(Of CLS_BookStructure)
    End Interface

End Namespace
