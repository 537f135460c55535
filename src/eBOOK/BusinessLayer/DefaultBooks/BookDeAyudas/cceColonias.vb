' Defines the built-in neighborhood help book and its lookup, in the same shape as the postal code
' book. GetTemplateFieldCollection supplies three header fields, and GetBookStructure wraps them
' with the book name and version. Unlike the postal code book, FillHelpBook loads its data by
' running SQL scripts from gUseControl against the book's header table inside one transaction.
' GetorCreateHelp finds or creates the CLS_HELP entry over that table. Both of these need the book
' to exist first.
Imports System.Reflection
Imports System.Linq
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL

Namespace eBook.BusinessLayer.DefaultBooks.BookDeAyudas
    Public Class cceColonias
        Private m_Version As String = "5.2.0.0"
        ''' <summary>
        ''' Key for GetBook, CLS_BookDataset and the header table lookup in CLS_MAESTRA; also serves
        ''' as the book and template description.
        ''' </summary>
        Public m_BookName As String = "Colonias"

        ''' <summary>
        ''' Three caracter fields in section E at X 5 and Y 25, 45 and 65. Id_Colonia and Código
        ''' Postal are mandatory, while Descripción, with length 300, is optional. Errors are
        ''' rethrown as a new Exception with the same message.
        ''' </summary>
        Public Function GetTemplateFieldCollection() As eBOOK.BusinessLayer.CLS_Template_Field_Collection
            Try
                Dim _TemplateFieldsCollection As New eBOOK.BusinessLayer.CLS_Template_Field_Collection
                Dim _templateFields As New eBOOK.BusinessLayer.CLS_Template_Fields
                _templateFields = New eBOOK.BusinessLayer.CLS_Template_Fields
                _templateFields.Coord_X = 5
                _templateFields.Coord_Y = 25                       'Coordenada y
                _templateFields.Description = "Id_Colonia"
                _templateFields.Documentation = "Id_Colonia"           'Descripcion larga del campo
                _templateFields.FieldName = "Id_Colonia"               'Nombre del campo interno, no debe tener espacios
                _templateFields.FieldType = "caracter"    'Tipo de Campo
                _templateFields.Hide = False                       'Campo Oculto
                _templateFields.Length = 5                         'Longitud
                _templateFields.isMandatory = True                      'Campo Obligatorio
                _templateFields.Letter = String.Empty            'Etiqueta del campo
                _templateFields.Read_Only = False                  'Sólo Lectura
                _templateFields.SectionType = "E"c                  'Sección tipo E=Encabezado
                _templateFields.TabIndex = 1              'Orden del Campo
                _templateFields.Width = 112
                _TemplateFieldsCollection.Add(_templateFields)

                _templateFields = New eBOOK.BusinessLayer.CLS_Template_Fields
                _templateFields.Coord_X = 5
                _templateFields.Coord_Y = 45                       'Coordenada y
                _templateFields.Description = "Código Postal"
                _templateFields.Documentation = "Codigo Postal"           'Descripcion larga del campo
                _templateFields.FieldName = "Código Postal"               'Nombre del campo interno, no debe tener espacios
                _templateFields.FieldType = "caracter"                  'Tipo de Campo
                _templateFields.Hide = False                       'Campo Oculto
                _templateFields.Length = 6                         'Longitud
                _templateFields.isMandatory = True                      'Campo Obligatorio
                _templateFields.Letter = String.Empty            'Etiqueta del campo
                _templateFields.Read_Only = False                  'Sólo Lectura
                _templateFields.SectionType = "E"c                  'Sección tipo E=Encabezado
                _templateFields.TabIndex = 1              'Orden del Campo
                _templateFields.Width = 112
                _TemplateFieldsCollection.Add(_templateFields)


                _templateFields = New eBOOK.BusinessLayer.CLS_Template_Fields
                _templateFields.Coord_X = 5
                _templateFields.Coord_Y = 65                       'Coordenada y
                _templateFields.Description = "Descripción"
                _templateFields.Documentation = "Descripción"           'Descripcion larga del campo
                ' GetorCreateHelp names this field as Field3, so the spelling, accent included,
                ' must stay in step with it.
                _templateFields.FieldName = "Descripción"               'Nombre del campo interno, no debe tener espacios
                _templateFields.FieldType = "caracter"                  'Tipo de Campo
                _templateFields.Hide = False                       'Campo Oculto
                _templateFields.Length = 300                         'Longitud
                _templateFields.isMandatory = False                      'Campo Obligatorio
                _templateFields.Letter = String.Empty            'Etiqueta del campo
                _templateFields.Read_Only = False                  'Sólo Lectura
                _templateFields.SectionType = "E"c                  'Sección tipo E=Encabezado
                _templateFields.TabIndex = 2              'Orden del Campo
                _templateFields.Width = 112
                _TemplateFieldsCollection.Add(_templateFields)

                GetTemplateFieldCollection = _TemplateFieldsCollection

            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same packing as the other default books: the book info, flagged IsForModule, and the
        ''' template are combined for AssemblyName; errors keep the original as the inner exception.
        ''' </summary>
        Public Function GetBookStructure(ByVal AssemblyName As String) As eBOOK.BusinessLayer.CLS_BookStructure
            GetBookStructure = Nothing
            Try
                Dim _bookinfo As New eBook.EntityObjects.CLS_BookInfo
                _bookinfo.Description = Me.m_BookName
                _bookinfo.IsForModule = True
                _bookinfo.Name = Me.m_BookName

                Dim _templateinfo As New BusinessLayer.CLS_Template
                _templateinfo.Description = Me.m_BookName
                _templateinfo.Fields = Me.GetTemplateFieldCollection
                _templateinfo.Version = m_Version

                GetBookStructure = New eBOOK.BusinessLayer.CLS_BookStructure(AssemblyName, _bookinfo, Me.m_BookName, _templateinfo)
            Catch ex As Exception
                Throw New Exception(String.Format("Error al obtener la estructura del libro-maestra, {0}", ex.Message), ex)
            End Try
        End Function

        ''' <summary>
        ''' Runs only when the header table is empty and then returns True; otherwise it falls
        ''' through and returns False, the default Boolean value.
        ''' </summary>
        Public Function FillHelpBook() As Boolean
            Dim _Scripts() As String
            Dim _Dataset As New eBook.BusinessLayer.CLS_BookDataset(Me.m_BookName)
            Dim _TableName As String
            Dim _BookId As Integer
            Dim _SqlCmd As LORVAVEX.PROCNASA.DataAccess.CLS_SqlCommandWithTransaction
            Dim _Scriptcount As Integer

            If _Dataset IsNot Nothing AndAlso _Dataset.HeaderTable IsNot Nothing AndAlso _Dataset.HeaderTable.Rows.Count = 0 Then
                Dim objmaestra As New eBOOK.DataLayer.CLS_MAESTRA
                ' Resolves the physical header table and its book id from the book name, since the
                ' scripts address the table directly rather than going through the dataset.
                _TableName = objmaestra.GetHeaderTableName(Me.m_BookName)
                _BookId = objmaestra.GetBookIdbyTableName(_TableName)
                ' Placeholders are substituted before splitting: with table T_COL and book id 8,
                ' every [$TABLE_NAME$] becomes T_COL and every [$BOOK_ID$] becomes 8. The result
                ' is then split on | into separate statements.
                _Scripts = gUseControl.FillHelpDataColonias.Replace("[$TABLE_NAME$]", _TableName).Replace("[$BOOK_ID$]", CStr(_BookId)).Split("|"c)
                _Scriptcount = 0
                ' One command object and one transaction serve all the statements, so their
                ' changes are committed together.
                _SqlCmd = New LORVAVEX.PROCNASA.DataAccess.CLS_SqlCommandWithTransaction(CONFIG.SystemConnectionString)
                For Each statement As String In _Scripts
                    _Scriptcount = _Scriptcount + 1
                    _SqlCmd.ExecuteNonQuery(statement)
                Next
                ' Commit comes after the last statement; an exception from any statement leaves
                ' the loop before this line, so the commit is not reached.
                _SqlCmd.CommitTransaction()
                Return True
            End If

        End Function

        ''' <summary>
        ''' Returns the id of the Colonias help entry and creates the entry on the first call;
        ''' returns 0 when the book is not found.
        ''' </summary>
        Public Function GetorCreateHelp() As Integer
            Try
                Dim _bookbal As New eBOOK.BusinessLayer.CLS_Book
                Dim _BookInfo As eBook.EntityObjects.CLS_BookInfo = _bookbal.GetBook(Me.m_BookName)
                If _BookInfo IsNot Nothing AndAlso _BookInfo.Id > 0 Then
                    Dim _help As New CLS_HELP
                    'Creando el Colonias
                    Dim _tabestinfo As New eBook.EntityObjects.CLS_TabEstInfo
                    Dim _tabestlist As List(Of eBook.EntityObjects.CLS_TabEstInfo)

                    _tabestinfo.Description = "Lista de Colonias"
                    ' Entries are matched by description alone; the first match is reused.
                    _tabestlist = _help.FindBy(_tabestinfo)
                    If _tabestlist IsNot Nothing AndAlso _tabestlist.Count > 0 Then
                        GetorCreateHelp = _tabestlist.Item(0).Id
                    Else
                        _tabestinfo.Field1 = "Id_Colonia"
                        _tabestinfo.Field2 = "Código Postal"
                        _tabestinfo.Field3 = "Descripción"

                        ' Book id 20, for example, gives Code {00000000}20.
                        _tabestinfo.Code = "{00000000}" + _BookInfo.Id.ToString
                        _tabestinfo.Header1 = "Id_Colonia"
                        _tabestinfo.Header2 = "Código Postal"
                        _tabestinfo.Header3 = "Descripción"
                        ' The lookup reads the header table that the scripts in FillHelpBook
                        ' populate.
                        _tabestinfo.TableName = _BookInfo.HeaderTableName
                        GetorCreateHelp = _help.Save(_tabestinfo)
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function
    End Class
End Namespace
