' Defines the Pais help book, which has only two fields, name and description, along with its book
' structure, seeding from cce.getListaPais, and lookup or creation of its help entry.
' GetBookStructure gets the fields from GetTemplateFieldCollection. FillHelpBook writes rows keyed
' by those same FieldName values. GetorCreateHelp fills only two field and header slots and
' returns 0 when the book is not registered.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace eBook.BusinessLayer.DefaultBooks.BookDeAyudas
    Public Class ccePais
        ''' <summary>
        ''' Template version used by GetBookStructure; read when the instance is created.
        ''' </summary>
        Private Property VersionCreator As String = cce.getVersionCreator

        ''' <summary>
        ''' Book name read by GetBookStructure, FillHelpBook and GetorCreateHelp; reassigning this
        ''' public field redirects them.
        ''' </summary>
        Public m_BookName As String = cce.getPais

        ''' <summary>
        ''' Builds two fields at X 5 and Y 25 and 45, both 112 wide and of the cce char type. Name
        ''' is mandatory with length 3; description is optional with length 300.
        ''' </summary>
        Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
            Try
                Dim m_Template_Field_Collection As New CLS_Template_Field_Collection

                Dim m_Template_Field As New CLS_Template_Fields

                m_Template_Field = New CLS_Template_Fields()
                m_Template_Field.Coord_X = 5
                m_Template_Field.Coord_Y = 25
                m_Template_Field.Description = cce.getNombre
                ' The name field's column is cce.getNombre, which receives the first part of each
                ' seed record.
                m_Template_Field.FieldName = cce.getNombre
                m_Template_Field.FieldType = cce.getCharType
                m_Template_Field.Hide = False
                m_Template_Field.Length = 3
                m_Template_Field.isMandatory = True
                m_Template_Field.Letter = String.Empty
                m_Template_Field.Read_Only = False
                m_Template_Field.SectionType = "E"c
                m_Template_Field.TabIndex = 1
                m_Template_Field.Width = 112
                m_Template_Field_Collection.Add(m_Template_Field)

                m_Template_Field = New CLS_Template_Fields()
                m_Template_Field.Coord_X = 5
                m_Template_Field.Coord_Y = 45
                m_Template_Field.Description = cce.getDescripcion
                m_Template_Field.FieldName = cce.getDescripcion
                m_Template_Field.FieldType = cce.getCharType
                m_Template_Field.Hide = False
                m_Template_Field.Length = 300
                m_Template_Field.isMandatory = False
                m_Template_Field.Letter = String.Empty
                m_Template_Field.Read_Only = False
                m_Template_Field.SectionType = "E"c
                m_Template_Field.TabIndex = 2
                m_Template_Field.Width = 112
                m_Template_Field_Collection.Add(m_Template_Field)

                Return m_Template_Field_Collection

            Catch ex As Exception
                ' Callers receive a new exception holding only the message.
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Combines book info and a template, both described by m_BookName, with AssemblyName into
        ''' a CLS_BookStructure. Failures are rethrown with a prefix and the original as the inner
        ''' exception.
        ''' </summary>
        Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            Dim BookStructure As CLS_BookStructure = Nothing
            Try
                Dim CLS_BookInfo As New CLS_BookInfo
                CLS_BookInfo.Description = m_BookName
                CLS_BookInfo.IsForModule = True
                CLS_BookInfo.Name = m_BookName

                Dim CLS_Template As New CLS_Template
                CLS_Template.Description = m_BookName
                CLS_Template.Fields = GetTemplateFieldCollection()
                CLS_Template.Version = VersionCreator

                BookStructure = New CLS_BookStructure _
                    (AssemblyName, CLS_BookInfo, m_BookName, CLS_Template)

            Catch ex As Exception
                Throw New Exception(String.Format("Error creando estructura. Detalle: {0}", ex.Message), ex)
            End Try
            Return BookStructure
        End Function

        ''' <summary>
        ''' Seeds the table only when it exists and is empty, returning True; otherwise it yields
        ''' the default False.
        ''' </summary>
        Public Function FillHelpBook() As Boolean
            Dim m_BookDataset As New CLS_BookDataset(m_BookName)
            If m_BookDataset IsNot Nothing AndAlso _
                m_BookDataset.HeaderTable IsNot Nothing AndAlso m_BookDataset.HeaderTable.Rows.Count = 0 Then
                Dim seedList As String = cce.getListaPais
                ' Each '|'-separated record holds two ';'-separated parts, so "X;Y" gives name X
                ' and description Y. A record without a ';' throws at parts(1).
                Dim entries() As String = seedList.Split("|"c)
                For Each m_register As String In entries
                    Dim row As DataRow = m_BookDataset.HeaderTable.NewRow
                    Dim parts As String() = m_register.Split(";"c)
                    row.Item(cce.getNombre) = parts(0)
                    row.Item(cce.getDescripcion) = parts(1)
                    m_BookDataset.HeaderTable.Rows.Add(row)
                Next
                ' All the new rows are saved with a single Update.
                m_BookDataset.Update()
                Return True
            End If
        End Function

        ''' <summary>
        ''' Returns the help entry Id for this book, creating the entry when none matches its
        ''' Description. Returns 0 when the book is missing or its Id is not positive.
        ''' </summary>
        Public Function GetorCreateHelp() As Integer
            Try
                Dim cBook As New CLS_Book
                Dim BookInfo_ As CLS_BookInfo = cBook.GetBook(m_BookName)
                GetorCreateHelp = 0
                If BookInfo_ IsNot Nothing AndAlso BookInfo_.Id > 0 Then
                    Dim m_cHelp As New CLS_HELP
                    Dim m_TabEst As New CLS_TabEstInfo
                    m_TabEst.Description = cce.getAyudaPais

                    Dim m_TabEstCol As List(Of CLS_TabEstInfo) = _
                        m_cHelp.FindBy(m_TabEst)

                    If m_TabEstCol IsNot Nothing AndAlso m_TabEstCol.Count > 0 Then
                        ' When FindBy returns several matches, the first one wins.
                        GetorCreateHelp = m_TabEstCol(0).Id
                    Else
                        m_TabEst.Field1 = cce.getNombre
                        m_TabEst.Field2 = cce.getDescripcion
                        ' The code comes from cce.getId and the book's Id as text.
                        m_TabEst.Code = cce.getId + BookInfo_.Id.ToString
                        m_TabEst.Header1 = cce.getTituloNombre
                        m_TabEst.Header2 = cce.getDescripcion
                        m_TabEst.TableName = BookInfo_.HeaderTableName
                        ' The result is whatever Save returns.
                        GetorCreateHelp = m_cHelp.Save(m_TabEst)
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function

    End Class
End Namespace
