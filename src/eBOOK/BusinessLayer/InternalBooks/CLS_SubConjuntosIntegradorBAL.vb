' Business-layer access to records that pair an integrador id with a subconjunto id, also
' described as an internal book for its form. Data calls go straight to members of
' CLS_SubConjuntosIntegradorDAL through the type name, so this class keeps no connection or other
' state of its own. Save validates through val_No_vacio before choosing insert or update by Id.
' GetTemplateFieldStruct returns three field definitions stacked in one column.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.InternalBooks

Namespace eBook.BusinessLayer.InternalBooks
Public Class CLS_SubConjuntosIntegradorBAL
    Inherits CLS_InternalBook

    Implements IInternalBook
    Public Const [m_BookName] = "iIntegradorSubConjuntos"
    Public Const [m_BookDescription] = "Subconjuntos del Integrador"

    Public ReadOnly Property [BookName] As String Implements IInternalBook.BookName
        Get
            Return m_BookName
        End Get
    End Property

    Public ReadOnly Property [BookDescription]() As String Implements IInternalBook.BookDescription
        Get
            Return m_BookDescription
        End Get
    End Property

    Public Function GetEntityObject(ByVal Id As Integer) As CLS_SubConjuntosIntegradorInfo
        Return CLS_SubConjuntosIntegradorDAL.GetEntityObject(Id)
    End Function

    ''' <summary>
    ''' Returns the Id of the record for the given pair, with the integrador id passed first and the
    ''' subconjunto id second.
    ''' </summary>
    Public Function GetIdRelacion_IntegradorIdSubConjuntoId(ByVal idIntegrador As Integer, ByVal idSubconjunto As Integer) As Integer
        Return CLS_SubConjuntosIntegradorDAL.GetIdRelacion_IntegradorIdSubConjuntoId(idIntegrador, idSubconjunto)
    End Function

    ''' <summary>
    ''' Id 0 (Nothing) inserts and returns the DAL's result, and any other Id updates and returns
    ''' that same Id. A null argument skips every branch, and the function ends returning Integer's
    ''' default of 0 without throwing.
    ''' </summary>
    Public Function Save(ByVal SubConjuntosIntegrador As CLS_SubConjuntosIntegradorInfo) As Integer
        Dim Msg As String
        Try
            If SubConjuntosIntegrador IsNot Nothing Then

                With SubConjuntosIntegrador
                    ' val_No_vacio either returns True or throws, so a DAL call only happens after
                    ' both ids pass.
                    If val_No_vacio(SubConjuntosIntegrador) Then

                        If .Id = Nothing Then
                            Return CLS_SubConjuntosIntegradorDAL.Insert(SubConjuntosIntegrador)
                        Else
                            CLS_SubConjuntosIntegradorDAL.Update(SubConjuntosIntegrador)
                            Return SubConjuntosIntegrador.Id
                        End If

                    End If

                End With

            End If
        Catch ex As Exception
            ' A validation failure passes through this catch and the one in val_No_vacio, so the
            ' prefix appears twice. For example: "Se genero la siguiente excepcion. Se genero la
            ' siguiente excepcion. El Id del Integrador No puede quedar vacío."
            Msg = String.Format("Se genero la siguiente excepcion. {0}", ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function
    Private Function val_No_vacio(ByVal info As CLS_SubConjuntosIntegradorInfo) As Boolean
        Dim Msg As String
        Try
            If info IsNot Nothing Then
                With info
                    ' Both ids are tested with String.IsNullOrEmpty, that is, on their text form.
                    ' The integrador check runs first, so when both are empty only its message is
                    ' reported.
                    If String.IsNullOrEmpty(.IntegradorId) Then Throw New Exception("El Id del Integrador No puede quedar vacío.")
                    If String.IsNullOrEmpty(.SubconjuntoId) Then Throw New Exception("El Id del SubConjunto no puede quedar vacío.")
                End With
            End If
            ' A null info is reported as valid here; Save has already excluded that case before
            ' calling.
            Return True
        Catch ex As Exception
            Msg = String.Format("Se genero la siguiente excepcion. {0}", ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function
    Public Function FindBy(ByVal SubConjuntosIntegrador As CLS_SubConjuntosIntegradorInfo) As List(Of CLS_SubConjuntosIntegradorInfo)
        Return CLS_SubConjuntosIntegradorDAL.FindBy(SubConjuntosIntegrador)
    End Function

    Public Function getSimpleTableByIdConfig(ByVal IdIntegradorConfig As Integer) As DataTable
        Return CLS_SubConjuntosIntegradorDAL.getSimpleTableByIdConfig(IdIntegradorConfig)
    End Function

#Region "Propiedades especiales para la definicion de libro"
    Public ReadOnly Property [Version]() As String Implements IInternalBook.Version
        Get
            Return "1.0B"
        End Get
    End Property

    Public ReadOnly Property [FixedHeaderTable]() As Boolean Implements IInternalBook.FixedHeaderTable
        Get
            Return m_FixedTableName
        End Get
    End Property
    Public Const m_FixedTableName As Boolean = True

    ''' <summary>
    ''' lst_sectionFields stays Nothing until the list is complete, so a failure part-way never
    ''' hands back a partial list.
    ''' </summary>
    Public Function GetTemplateFieldStruct() As CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
        Dim lst_sectionFields As CLS_Template_Field_Collection = Nothing
        Try
            Dim olst_Fields As New CLS_Template_Field_Collection

            ' The fields stack at X 5 in steps of 20 (Y 5, 25, 45). Only the name field is
            ' read-only, and it is wider (100) and longer (500) than the two numeric id fields.
            Dim Entity2 As New CLS_Template_Fields
            Entity2.Coord_X = 5
            Entity2.Coord_Y = 5
            Entity2.Description = "Integrador  Id"
            Entity2.FieldName = "Integrador_Id_analitica"
            Entity2.FieldType = "Numerico"
            Entity2.isMandatory = False
            Entity2.SectionType = "E"
            Entity2.Width = 50
            olst_Fields.Add(Entity2)

            Entity2 = New CLS_Template_Fields
            Entity2.Coord_X = 5
            Entity2.Coord_Y = 25
            Entity2.Description = "Sub Conjunto Id"
            Entity2.FieldName = "Subconjunto_Id_analitica"
            Entity2.FieldType = "Numerico"
            Entity2.isMandatory = False
            Entity2.SectionType = "E"
            Entity2.Width = 50
            olst_Fields.Add(Entity2)


            Entity2 = New CLS_Template_Fields
            Entity2.Coord_X = 5
            Entity2.Coord_Y = 45
            Entity2.Description = "Sub Conjunto Nombre"
            Entity2.FieldName = "ConjuntoNombre"
            Entity2.FieldType = "Caracteres"
            Entity2.isMandatory = False
            Entity2.Read_Only = True
            Entity2.SectionType = "E"
            Entity2.Width = 100
            Entity2.Length = 500
            olst_Fields.Add(Entity2)

            lst_sectionFields = olst_Fields
        Catch ex As Exception
            Dim Msg As String
            Msg = String.Format("Se genero la siguiente excepcion. {0}", ex.Message)
            Console.WriteLine(Msg)
            ' Logs and rethrows the same exception object, unlike Save, which replaces it with a
            ' new Exception.
            Throw ex
        End Try
        Return lst_sectionFields
    End Function
#End Region

End Class
End Namespace
