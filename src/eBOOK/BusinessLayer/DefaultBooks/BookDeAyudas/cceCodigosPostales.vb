' Defines the built-in postal code help book and its lookup. GetTemplateFieldCollection supplies
' four header-section text fields, and GetBookStructure wraps them with the book name and version
' for registration. Once the book exists, FillHelpBook loads its empty header table from a
' delimited string held by gUseControl. GetorCreateHelp then finds or creates the CLS_HELP entry
' that points at the book's header table. The field names are shared by the template, the row
' columns in FillHelpBook and Field1 to Field4 of the help entry, so a rename must be made in all
' three places.
Imports System.Reflection
Imports System.Linq
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL

Namespace eBook.BusinessLayer.DefaultBooks.BookDeAyudas
    Public Class cceCodigosPostales
        ''' <summary>
        ''' Version string stamped on the template in GetBookStructure.
        ''' </summary>
        Private m_Version As String = "5.2.0.0"
        ''' <summary>
        ''' Serves as book name, book description and template description, and as the key for the
        ''' GetBook and CLS_BookDataset lookups.
        ''' </summary>
        Public m_BookName As String = "Codigos_Postales"

        ''' <summary>
        ''' Builds the fields in display order: each sits at X 5, Y grows by 20 (25, 45, 65, 85) and
        ''' TabIndex runs from 1 to 4. All of them are caracter fields in section E, and only
        ''' Id_Ciudad is optional. Any error is rethrown as a new Exception with the same message.
        ''' </summary>
        Public Function GetTemplateFieldCollection() As eBOOK.BusinessLayer.CLS_Template_Field_Collection
            Try
                Dim _TemplateFieldsCollection As New eBOOK.BusinessLayer.CLS_Template_Field_Collection
                Dim _templateFields As New eBOOK.BusinessLayer.CLS_Template_Fields

                ' Each block creates a new object, so the collection never holds the same
                ' reference twice.
                _templateFields = New eBOOK.BusinessLayer.CLS_Template_Fields
                _templateFields.Coord_X = 5
                _templateFields.Coord_Y = 25                       'Coordenada y
                _templateFields.Description = "Código Postal"
                _templateFields.Documentation = "Codigo Postal"           'Descripcion larga del campo
                ' FillHelpBook writes to the column with this exact name, including the space and
                ' the accent.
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
                _templateFields.Coord_Y = 45                       'Coordenada y
                _templateFields.Description = "Id_Estado"
                _templateFields.Documentation = "Id_Estado Postal"           'Descripcion larga del campo
                _templateFields.FieldName = "Id_Estado"               'Nombre del campo interno, no debe tener espacios
                _templateFields.FieldType = "caracter"                  'Tipo de Campo
                _templateFields.Hide = False                       'Campo Oculto
                _templateFields.Length = 3                         'Longitud
                _templateFields.isMandatory = True                      'Campo Obligatorio
                _templateFields.Letter = String.Empty           'Etiqueta del campo
                _templateFields.Read_Only = False                  'Sólo Lectura
                _templateFields.SectionType = "E"c                  'Sección tipo E=Encabezado
                _templateFields.TabIndex = 2              'Orden del Campo
                _templateFields.Width = 112
                _TemplateFieldsCollection.Add(_templateFields)

                _templateFields = New eBOOK.BusinessLayer.CLS_Template_Fields
                _templateFields.Coord_X = 5
                _templateFields.Coord_Y = 65                       'Coordenada y
                _templateFields.Description = "Id_Municipio"
                _templateFields.Documentation = "Id_Municipio Postal"           'Descripcion larga del campo
                _templateFields.FieldName = "Id_Municipio"               'Nombre del campo interno, no debe tener espacios
                _templateFields.FieldType = "caracter"                  'Tipo de Campo
                _templateFields.Hide = False                       'Campo Oculto
                _templateFields.Length = 3                         'Longitud
                _templateFields.isMandatory = True                      'Campo Obligatorio
                _templateFields.Letter = String.Empty           'Etiqueta del campo
                _templateFields.Read_Only = False                  'Sólo Lectura
                _templateFields.SectionType = "E"c                  'Sección tipo E=Encabezado
                _templateFields.TabIndex = 3              'Orden del Campo
                _templateFields.Width = 112
                _TemplateFieldsCollection.Add(_templateFields)

                _templateFields = New eBOOK.BusinessLayer.CLS_Template_Fields
                _templateFields.Coord_X = 5
                _templateFields.Coord_Y = 85                       'Coordenada y
                _templateFields.Description = "Id_Ciudad"
                _templateFields.Documentation = "Id_Ciudad Postal"           'Descripcion larga del campo
                _templateFields.FieldName = "Id_Ciudad"               'Nombre del campo interno, no debe tener espacios
                _templateFields.FieldType = "caracter"                  'Tipo de Campo
                _templateFields.Hide = False                       'Campo Oculto
                _templateFields.Length = 3                         'Longitud
                _templateFields.isMandatory = False                      'Campo Obligatorio
                _templateFields.Letter = String.Empty           'Etiqueta del campo
                _templateFields.Read_Only = False                  'Sólo Lectura
                _templateFields.SectionType = "E"c                  'Sección tipo E=Encabezado
                _templateFields.TabIndex = 4              'Orden del Campo
                _templateFields.Width = 112
                _TemplateFieldsCollection.Add(_templateFields)

                ' The return value is assigned only here; an exception raised before this point
                ' leaves through the Catch.
                GetTemplateFieldCollection = _TemplateFieldsCollection

            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Packs the book info, flagged IsForModule, and the template into a CLS_BookStructure for
        ''' AssemblyName; errors are wrapped with the original kept as the inner exception.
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
        ''' Fills only a header table that has no rows, so a second call adds nothing and returns
        ''' False, the default Boolean value. Rows are built in memory and saved by a single Update.
        ''' </summary>
        Public Function FillHelpBook() As Boolean
            Dim _HeaderRow As DataRow
            Dim _Dataset As New eBook.BusinessLayer.CLS_BookDataset(Me.m_BookName)
            If _Dataset IsNot Nothing AndAlso _Dataset.HeaderTable IsNot Nothing AndAlso _Dataset.HeaderTable.Rows.Count = 0 Then
                ' The data string holds records separated by | with four values separated by ; in
                ' field order, e.g. "A;B;C;D" gives Código Postal A, Id_Estado B, Id_Municipio C
                ' and Id_Ciudad D. A record with fewer than four values throws
                ' IndexOutOfRangeException.
                For Each line As String In gUseControl.FillHelpDataCodigosPostales.Split("|"c)
                    _HeaderRow = _Dataset.HeaderTable.NewRow
                    Dim items() As String = line.Split(";"c)
                    _HeaderRow.Item("Código Postal") = items(0)
                    _HeaderRow.Item("Id_Estado") = items(1)
                    _HeaderRow.Item("Id_Municipio") = items(2)
                    _HeaderRow.Item("Id_Ciudad") = items(3)
                    _Dataset.HeaderTable.Rows.Add(_HeaderRow)
                Next
                _Dataset.Update()
                FillHelpBook = True
            End If
        End Function

        ''' <summary>
        ''' Returns the id of the help entry for this book and creates the entry on the first call.
        ''' Returns 0, the default Integer, when the book does not exist yet, so the book must be
        ''' created first.
        ''' </summary>
        Public Function GetorCreateHelp() As Integer
            Try
                Dim _bookbal As New eBOOK.BusinessLayer.CLS_Book
                Dim _BookInfo As eBook.EntityObjects.CLS_BookInfo = _bookbal.GetBook(Me.m_BookName)
                If _BookInfo IsNot Nothing AndAlso _BookInfo.Id > 0 Then
                    Dim _help As New CLS_HELP
                    'Creando el CodigoPostales
                    Dim _tabestinfo As New eBook.EntityObjects.CLS_TabEstInfo
                    Dim _tabestlist As List(Of eBook.EntityObjects.CLS_TabEstInfo)

                    _tabestinfo.Description = "Lista de Codigos_Postales"
                    ' Existing entries are matched by description alone; the first match wins.
                    _tabestlist = _help.FindBy(_tabestinfo)
                    If _tabestlist IsNot Nothing AndAlso _tabestlist.Count > 0 Then
                        GetorCreateHelp = _tabestlist.Item(0).Id
                    Else
                        _tabestinfo.Field1 = "Código Postal"
                        _tabestinfo.Field2 = "Id_Estado"
                        _tabestinfo.Field3 = "Id_Municipio"
                        _tabestinfo.Field4 = "Id_Ciudad"

                        ' Code is the fixed prefix followed by the book id, e.g. book id 15 gives
                        ' {00000000}15.
                        _tabestinfo.Code = "{00000000}" + _BookInfo.Id.ToString
                        _tabestinfo.Header1 = "Código Postal"
                        ' Header labels 2 to 4 differ from the field names they title.
                        _tabestinfo.Header2 = "Ref_Estado"
                        _tabestinfo.Header3 = "Ref_Municipio"
                        _tabestinfo.Header4 = "Ref_Ciudad"
                        ' Points the lookup at the book's header table, the same table that
                        ' FillHelpBook fills.
                        _tabestinfo.TableName = _BookInfo.HeaderTableName
                        GetorCreateHelp = _help.Save(_tabestinfo)
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Applies the same test that GetorCreateHelp uses: the book counts as created only when it
        ''' is found with an Id above zero.
        ''' </summary>
        Public Function BookIsCreated() As Boolean
            Dim _Bal As New eBOOK.BusinessLayer.CLS_Book
            Dim _BookInfo As eBook.EntityObjects.CLS_BookInfo = _Bal.GetBook(Me.m_BookName)
            If _BookInfo IsNot Nothing AndAlso _BookInfo.Id > 0 Then
                BookIsCreated = True
            Else
                BookIsCreated = False
            End If
        End Function

    End Class
End Namespace
