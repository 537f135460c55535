' Keeps an ordered list of CLS_Template_Fields and provides lookups, filters and merges over it.
' Shared factory methods build a template's field list from three data-layer sources. Each factory
' overload fills three query objects with the template id and, optionally, a section, then passes
' them to a private builder. The builder queries CLS_DOC_GRL01, CLS_DOC_CVE02 and CLS_Doc_Num03 in
' that order and appends what they return. The complete builders convert rows through
' CLS_Template_Fields constructors and drop repeated names, while the SimpleHelp builders copy a
' few properties by hand and keep every row. Methods with a Try block log failures to the console,
' and all except the + operator then rethrow.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.PROCNASA


Namespace eBOOK.BusinessLayer

    ''' <summary>
    ''' Implements only the non-generic ICollection, so For Each over an instance yields Object and
    ''' each loop here types its variable as CLS_Template_Fields to cast the items back.
    ''' </summary>
    Public Class CLS_Template_Field_Collection

        Implements ICollection

        ''' <summary>
        ''' Backing store for every member. It can hold Nothing entries, which Contains,
        ''' GetEmailFields, GetArray and the + operator skip.
        ''' </summary>
        Private arlst As New ArrayList

        Public Property ConnectionString As String

        ''' <summary>
        ''' Casts the stored object back to CLS_Template_Fields. An index outside 0 to Count-1 makes
        ''' the ArrayList throw ArgumentOutOfRangeException, and the setter replaces an entry in
        ''' place without changing Count.
        ''' </summary>
        Default Public Property Item(index As Integer) As CLS_Template_Fields
            Get
                Return CType(arlst.Item(index), CLS_Template_Fields)
            End Get
            Set(value As CLS_Template_Fields)
                arlst.Item(index) = value
            End Set
        End Property


        Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
            Get
                Return arlst.Count
            End Get
        End Property


        ''' <summary>
        ''' Nothing here locks the list, so callers sharing an instance across threads must lock
        ''' SyncRoot, which is the collection itself.
        ''' </summary>
        Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' Appends at the end without any name or duplicate check; the complete builders call
        ''' Contains first when they need unique names.
        ''' </summary>
        Public Sub Add(ByVal Field As CLS_Template_Fields)
            arlst.Add(Field)
        End Sub

        ''' <summary>
        ''' Removes only the first entry the ArrayList finds equal to Field, and does nothing if
        ''' there is none.
        ''' </summary>
        Public Sub Remove(ByVal Field As CLS_Template_Fields)
            arlst.Remove(Field)
        End Sub

        ''' <summary>
        ''' Later items shift down one index, and an index outside the list throws.
        ''' </summary>
        Public Sub RemoveAt(ByVal index As Integer)
            arlst.RemoveAt(index)
        End Sub

        Public Sub Clear()
            arlst.Clear()
        End Sub

        ''' <summary>
        ''' Returns -1 when the field is absent, which SortFieldsByTabIndex uses to tell whether a
        ''' field was already placed.
        ''' </summary>
        Public Function IndexOf(ByVal Field As CLS_Template_Fields) As Integer
            Return arlst.IndexOf(Field)
        End Function

        ''' <summary>
        ''' Writes the items one by one starting at index, so with 3 items and index 2 they land in
        ''' slots 2, 3 and 4. If the array is too short, SetValue throws part-way and the earlier
        ''' slots stay written.
        ''' </summary>
        Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
            Dim i As Object
            For Each i In arlst
                array.SetValue(i, index)
                index += 1
            Next
        End Sub

        ''' <summary>
        ''' Enumerates the backing list directly, so adding or removing items during a For Each
        ''' makes the enumerator throw InvalidOperationException.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return arlst.GetEnumerator
        End Function

        ''' <summary>
        ''' Compares names trimmed and upper-cased, so " code" and "CODE" match. The first hit ends
        ''' the loop, and an empty list gives False.
        ''' </summary>
        Public Function Contains(ByVal FieldName As String) As Boolean
            Dim resp As Boolean
            Try
                If Not arlst Is Nothing AndAlso arlst.Count > 0 Then
                    Dim ltf As CLS_Template_Fields
                    For Each ltf In arlst
                        ' Null entries are skipped before FieldName is read.
                        If Not ltf Is Nothing AndAlso ltf.FieldName.Trim.ToUpper = FieldName.Trim.ToUpper Then
                            resp = True
                            Exit For
                        End If
                    Next
                End If
            Catch ex As Exception
                ' Logs the message, then rethrows the same exception object.
                Console.WriteLine("Contains:" + ex.Message)
                Throw ex
            End Try
            Return resp
        End Function

        ''' <summary>
        ''' Returns Nothing, not an empty collection, when this collection is empty. Otherwise it
        ''' returns a new collection, possibly empty, holding the same field objects whose IsEmail
        ''' is True, in their original order.
        ''' </summary>
        Public Function GetEmailFields() As CLS_Template_Field_Collection
            Dim arlTmp As CLS_Template_Field_Collection = Nothing
            Try
                If Count > 0 Then
                    arlTmp = New CLS_Template_Field_Collection

                    Dim ltf As CLS_Template_Fields
                    For Each ltf In Me
                        If Not ltf Is Nothing AndAlso ltf.IsEmail Then arlTmp.Add(ltf)
                    Next
                End If
                Return arlTmp
            Catch ex As Exception
                Console.WriteLine("GetEmailFields:" + ex.Message)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Turns each non-null field into whatever its GetClassArray returns and collects those
        ''' results in a plain ArrayList; an empty collection yields Nothing.
        ''' </summary>
        Friend Function GetArray() As ArrayList
            Dim arlTmp As ArrayList = Nothing
            Try
                If Count > 0 Then
                    arlTmp = New ArrayList

                    Dim ltf As CLS_Template_Fields
                    For Each ltf In Me
                        If Not ltf Is Nothing Then
                            arlTmp.Add(ltf.GetClassArray)
                        End If
                    Next
                    Return arlTmp
                End If
            Catch ex As Exception
                Dim msg As String = "GetArray:" + ex.Message
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Requires both a trimmed, case-insensitive name match and an exact SectionType match, so
        ''' the same name in two sections is told apart. Returns the first hit or Nothing.
        ''' </summary>
        Public Function GetField(ByVal FieldName As String, SectionType As Char) As CLS_Template_Fields
            Dim retFld As CLS_Template_Fields = Nothing
            Try
                If Count > 0 Then
                    Dim ltf As CLS_Template_Fields
                    For Each ltf In arlst
                        If ltf.FieldName.Trim.ToUpper = FieldName.Trim.ToUpper AndAlso ltf.SectionType = SectionType Then
                            retFld = ltf
                            Exit For
                        End If
                    Next
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("GetField:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return retFld
        End Function

        ''' <summary>
        ''' Filters by exact PageIndex. An empty collection gives Nothing, while a non-empty one
        ''' with no fields on that page gives an empty collection, so callers must handle both
        ''' results.
        ''' </summary>
        Public Function GetPageFields(PageIndex As Integer) As CLS_Template_Field_Collection
            Dim arlRet As CLS_Template_Field_Collection = Nothing, arlFld As CLS_Template_Field_Collection

            Try
                If Not arlst Is Nothing AndAlso arlst.Count > 0 Then
                    arlFld = New CLS_Template_Field_Collection
                    Dim ltf As CLS_Template_Fields
                    For Each ltf In arlst
                        If ltf.PageIndex = PageIndex Then arlFld.Add(ltf)
                    Next
                    arlRet = arlFld
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("GetPageFields:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

            Return arlRet
        End Function

        ''' <summary>
        ''' Concatenates the two collections, Fields1 first, keeping duplicates and skipping null
        ''' items. When one side is Nothing or empty, the other operand itself is returned rather
        ''' than a copy: with A holding 2 fields and B empty, A + B is A, and adding to the result
        ''' changes A. Errors are logged and give Nothing instead of an exception.
        ''' </summary>
        Public Shared Operator +(ByVal Fields1 As CLS_Template_Field_Collection, ByVal Fields2 As CLS_Template_Field_Collection) As CLS_Template_Field_Collection
            Try
                Dim net As New CLS_Template_Field_Collection
                If Fields1 Is Nothing OrElse Fields1.Count <= 0 Then Return Fields2
                If Fields2 Is Nothing OrElse Fields2.Count <= 0 Then Return Fields1
                Dim ltf As CLS_Template_Fields
                For Each ltf In Fields1
                    If Not ltf Is Nothing Then net.Add(ltf)
                Next
                For Each ltf In Fields2
                    If Not ltf Is Nothing Then net.Add(ltf)
                Next
                Return net
            Catch ex As Exception
                Console.WriteLine("+:" + ex.Message)
                Return Nothing
            End Try
        End Operator

#Region "Complete Fields"

        ''' <summary>
        ''' Takes the system connection string from the global configuration and delegates to the
        ''' connection-string overload.
        ''' </summary>
        Public Shared Function getTemplateFields(ByVal TemplateId As Integer) As CLS_Template_Field_Collection
            Try
                Return getTemplateFields([GLOBAL].CONFIG.SystemConnectionString, TemplateId)
            Catch ex As Exception
                Dim msg As String = String.Format("getTemplateFields(SystemConnectionString):{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Fills all three query objects with only the template id, so fields from every section of
        ''' the template come back.
        ''' </summary>
        Public Shared Function getTemplateFields(ByVal ConnectionString As String, ByVal TemplateId As Integer) As CLS_Template_Field_Collection
            Dim arlRet As CLS_Template_Field_Collection = Nothing
            Try
                ' The three entity objects are the search criteria handed to the builder, one for
                ' each source it queries.
                Dim ltfg As New CLS_DOC_GRL01, ltfe As New CLS_TemplateFieldInfo, ltfimg As New CLS_Doc_Num03
                ltfg.Cve_Doc = TemplateId
                ltfe.TemplateId = TemplateId
                ltfimg.Cve_Doc = TemplateId
                arlRet = GetTemplateFieldsES(ltfg, ltfe, ltfimg, ConnectionString)
            Catch ex As Exception
                Dim msg As String = String.Format("getTemplateFields(SystemConnectionString):{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return arlRet
        End Function

        ''' <summary>
        ''' Also restricts each query to TipoSec. It calls the builder overload without a connection
        ''' string, so the choice of connection is left to the data-layer FindBy overloads.
        ''' </summary>
        Public Shared Function getTemplateFields(ByVal TemplateId As Integer, ByVal TipoSec As String) As CLS_Template_Field_Collection
            Dim arlRet As CLS_Template_Field_Collection = Nothing
            Try
                Dim ltfg As New CLS_DOC_GRL01, ltfe As New CLS_TemplateFieldInfo, ltfimg As New CLS_Doc_Num03
                ltfg.Cve_Doc = TemplateId
                ltfg.Tipo_Sec = TipoSec
                ltfe.TemplateId = TemplateId
                ltfe.SectionType = TipoSec
                ltfimg.Cve_Doc = TemplateId
                ltfimg.Tipo_Sec = TipoSec
                arlRet = GetTemplateFieldsES(ltfg, ltfe, ltfimg)
            Catch ex As Exception
                Dim msg As String = String.Format("getTemplateFields(SystemConnectionString):{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return arlRet
        End Function

        ''' <summary>
        ''' Applies the same section filter as the two-argument form but passes mConnectionString
        ''' through to every query.
        ''' </summary>
        Public Shared Function getTemplateFields(ByVal TemplateId As Integer, ByVal TipoSec As String, ByVal mConnectionString As String) As CLS_Template_Field_Collection
            Dim arlTmp As CLS_Template_Field_Collection = Nothing
            Try
                Dim ltfg As New CLS_DOC_GRL01, ltfe As New CLS_TemplateFieldInfo, ltfimg As New CLS_Doc_Num03
                ltfg.Cve_Doc = TemplateId
                ltfg.Tipo_Sec = TipoSec
                ltfe.TemplateId = TemplateId
                ltfe.SectionType = TipoSec
                ltfimg.Cve_Doc = TemplateId
                ltfimg.Tipo_Sec = TipoSec

                arlTmp = GetTemplateFieldsES(ltfg, ltfe, ltfimg, mConnectionString)
            Catch ex As Exception
                Dim msg As String = String.Format("getTemplateFields(SystemConnectionString):{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return arlTmp
        End Function

        ''' <summary>
        ''' Merges the sources in a fixed order: CLS_DOC_GRL01 rows first, then
        ''' CLS_TemplateFieldInfo rows from CLS_DOC_CVE02, then CLS_Doc_Num03 rows. A later row
        ''' whose trimmed name already exists, ignoring case, is dropped, so the order decides which
        ''' source wins; a general field "Total" hides a number field "TOTAL". The name check
        ''' ignores section, so a name used in two sections is kept only once.
        ''' </summary>
        Private Shared Function GetTemplateFieldsES(ltfg As CLS_DOC_GRL01, ltfe As CLS_TemplateFieldInfo, ltfimg As CLS_Doc_Num03, ByVal mConnectionString As String) As CLS_Template_Field_Collection
            Dim arlTmp As New CLS_Template_Field_Collection
            Try
                ' All three queries run before any merging, and a null or empty result from any
                ' source is skipped below.
                Dim arlGen() As CLS_DOC_GRL01 = CLS_DOC_GRL01.FindBy(ltfg, mConnectionString), arlEx As List(Of CLS_TemplateFieldInfo) = New CLS_DOC_CVE02() With {.ConnectionString = mConnectionString}.FindBy(ltfe), arlImg() As CLS_Doc_Num03 = CLS_Doc_Num03.FindBy(ltfimg, mConnectionString)
                If Not arlGen Is Nothing AndAlso arlGen.Length > 0 Then
                    For Each ltf In arlGen
                        ' Contains scans the whole list each time, so building n fields costs on
                        ' the order of n squared name comparisons.
                        If Not arlTmp.Contains(ltf.Nombre.Trim) Then arlTmp.Add(New CLS_Template_Fields(ltf))
                    Next
                End If
                If Not arlEx Is Nothing AndAlso arlEx.Count > 0 Then
                    For Each ltf In arlEx
                        If Not arlTmp.Contains(ltf.FieldName.Trim) Then arlTmp.Add(New CLS_Template_Fields(ltf))
                    Next
                End If
                If Not arlImg Is Nothing AndAlso arlImg.Length > 0 Then
                    For Each ltf In arlImg
                        ' Number rows are considered last, so they add only names that neither
                        ' earlier source produced.
                        If Not arlTmp.Contains(ltf.Nombre.Trim) Then arlTmp.Add(New CLS_Template_Fields(ltf))
                    Next
                End If
                Return arlTmp
            Catch ex As Exception
                Dim msg As String = String.Format("getTemplateFields(SystemConnectionString):{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Performs the same merge and de-duplication as the overload above, but calls the FindBy
        ''' overloads that take no connection string.
        ''' </summary>
        Private Shared Function GetTemplateFieldsES(ltfg As CLS_DOC_GRL01, ltfe As CLS_TemplateFieldInfo, ltfimg As CLS_Doc_Num03) As CLS_Template_Field_Collection
            Dim arlTmp As New CLS_Template_Field_Collection
            Try
                Dim arlGen() As CLS_DOC_GRL01 = CLS_DOC_GRL01.FindBy(ltfg), arlEx As List(Of CLS_TemplateFieldInfo) = New CLS_DOC_CVE02().FindBy(ltfe), arlImg() As CLS_Doc_Num03 = CLS_Doc_Num03.FindBy(ltfimg)
                If Not arlGen Is Nothing AndAlso arlGen.Length > 0 Then
                    For Each ltf In arlGen
                        If Not arlTmp.Contains(ltf.Nombre.Trim) Then arlTmp.Add(New CLS_Template_Fields(ltf))
                    Next
                End If
                If Not arlEx Is Nothing AndAlso arlEx.Count > 0 Then
                    For Each ltf In arlEx
                        If Not arlTmp.Contains(ltf.FieldName.Trim) Then arlTmp.Add(New CLS_Template_Fields(ltf))
                    Next
                End If
                If Not arlImg Is Nothing AndAlso arlImg.Length > 0 Then
                    For Each ltf In arlImg
                        If Not arlTmp.Contains(ltf.Nombre.Trim) Then arlTmp.Add(New CLS_Template_Fields(ltf))
                    Next
                End If

                Return arlTmp
            Catch ex As Exception
                Dim msg As String = String.Format("getTemplateFields(SystemConnectionString):{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

#End Region

#Region "SimpleHelp Fields"

        ''' <summary>
        ''' Queries every section of the template through the SimpleHelp_FindBy methods, without a
        ''' connection string.
        ''' </summary>
        Public Shared Function getTemplateFields_SimpleHelp(ByVal TemplateId As Integer) As CLS_Template_Field_Collection
            Dim arlRet As CLS_Template_Field_Collection = Nothing
            Try
                Dim ltfg As New CLS_DOC_GRL01, ltfimg As New CLS_Doc_Num03, ltfex As New CLS_TemplateFieldInfo
                ltfg.Cve_Doc = TemplateId
                ltfimg.Cve_Doc = TemplateId
                ltfex.TemplateId = TemplateId
                arlRet = GetTemplateFieldsES_SimpleHelp(ltfg, ltfex, ltfimg)
            Catch ex As Exception
                Dim msg As String = String.Format("getTemplateFields_SimpleHelp:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return arlRet
        End Function

        ''' <summary>
        ''' Queries every section, like the one-argument form, but sends connectionString to each
        ''' SimpleHelp_FindBy call.
        ''' </summary>
        Public Shared Function getTemplateFields_SimpleHelp(connectionString As String, ByVal TemplateId As Integer) As CLS_Template_Field_Collection
            Dim arlRet As CLS_Template_Field_Collection = Nothing
            Try
                Dim ltfg As New CLS_DOC_GRL01, ltfimg As New CLS_Doc_Num03, ltfex As New CLS_TemplateFieldInfo
                ltfg.Cve_Doc = TemplateId
                ltfimg.Cve_Doc = TemplateId
                ltfex.TemplateId = TemplateId
                arlRet = GetTemplateFieldsES_SimpleHelp(ltfg, ltfex, ltfimg, connectionString)
            Catch ex As Exception
                Dim msg As String = String.Format("getTemplateFields_SimpleHelp:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return arlRet
        End Function

        ''' <summary>
        ''' Restricts all three queries to the given Section and leaves the connection choice to the
        ''' data layer.
        ''' </summary>
        Public Shared Function getTemplateFields_SimpleHelp(ByVal TemplateId As Integer, ByVal Section As String) As CLS_Template_Field_Collection
            Dim arlRet As CLS_Template_Field_Collection = Nothing
            Try
                Dim ltfg As New CLS_DOC_GRL01, ltfimg As New CLS_Doc_Num03, ltfex As New CLS_TemplateFieldInfo
                ltfg.Cve_Doc = TemplateId
                ltfg.Tipo_Sec = Section

                ltfimg.Cve_Doc = TemplateId
                ltfimg.Tipo_Sec = Section

                ltfex.TemplateId = TemplateId
                ltfex.SectionType = Section

                arlRet = GetTemplateFieldsES_SimpleHelp(ltfg, ltfex, ltfimg)
            Catch ex As Exception
                Dim msg As String = String.Format("getTemplateFields_SimpleHelp:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return arlRet
        End Function

        ''' <summary>
        ''' Applies the Section filter and passes an explicit connection string through to the
        ''' builder.
        ''' </summary>
        Public Shared Function getTemplateFields_SimpleHelp(ByVal TemplateId As Integer, ByVal Section As String, connectionString As String) As CLS_Template_Field_Collection
            Dim arlRet As CLS_Template_Field_Collection = Nothing
            Try
                Dim ltfg As New CLS_DOC_GRL01, ltfimg As New CLS_Doc_Num03, ltfex As New CLS_TemplateFieldInfo
                ltfg.Cve_Doc = TemplateId
                ltfg.Tipo_Sec = Section

                ltfimg.Cve_Doc = TemplateId
                ltfimg.Tipo_Sec = Section

                ltfex.TemplateId = TemplateId
                ltfex.SectionType = Section

                arlRet = GetTemplateFieldsES_SimpleHelp(ltfg, ltfex, ltfimg, connectionString)
            Catch ex As Exception
                Dim msg As String = String.Format("getTemplateFields_SimpleHelp:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return arlRet
        End Function

        ''' <summary>
        ''' Rows are mapped by hand and no names are removed, so a name present in two sources
        ''' appears twice. Results still follow source order: general rows, then extended rows, then
        ''' number rows, each in the order its query returns them.
        ''' </summary>
        Private Shared Function GetTemplateFieldsES_SimpleHelp(ltfg As CLS_DOC_GRL01, ltfe As CLS_TemplateFieldInfo, ltfimg As CLS_Doc_Num03, ByVal mConnectionString As String) As CLS_Template_Field_Collection
            Dim arlTmp As New CLS_Template_Field_Collection, tf As CLS_Template_Fields
            Try
                Dim arlGen() As CLS_DOC_GRL01 = CLS_DOC_GRL01.SimpleHelp_FindBy(ltfg, mConnectionString), arlEx As List(Of CLS_TemplateFieldInfo) = New CLS_DOC_CVE02() With {.ConnectionString = mConnectionString}.SimpleHelp_FindBy(ltfe), arlImg() As CLS_Doc_Num03 = CLS_Doc_Num03.SimpleHelp_FindBy(ltfimg, mConnectionString)
                If Not arlGen Is Nothing AndAlso arlGen.Length > 0 Then
                    For Each ltf In arlGen
                        tf = New CLS_Template_Fields
                        With tf
                            .Id = ltf.Id_Dato01
                            .Description = ltf.Dato_Gen
                            .FieldName = ltf.Nombre
                            ' F_Obs chooses the field type: '1' gives "DateTime", '2' and '3' give
                            ' the names of two enumTipoDatoExpediente members, and any other value
                            ' falls back to "String".
                            Select Case ltf.F_Obs
                                Case "1"c
                                    .FieldType = "DateTime"
                                Case "2"c
                                    .FieldType = enumTipoDatoExpediente.TDE_Perfil.ToString
                                Case "3"c
                                    .FieldType = enumTipoDatoExpediente.TDE_ANIO.ToString
                                Case Else
                                    .FieldType = "String"
                            End Select
                            .SectionType = ltf.Tipo_Sec
                            .TabIndex = ltf.Idx_Tab
                            ' Only the exact string "1" marks a general field as Multiple. IIf
                            ' returns Object, which is converted to Boolean on assignment.
                            .Multiple = IIf(ltf.Multiple = "1", True, False)
                        End With
                        arlTmp.Add(tf)
                    Next
                End If
                If Not arlEx Is Nothing AndAlso arlEx.Count > 0 Then
                    For Each ltf In arlEx
                        tf = New CLS_Template_Fields
                        tf.Id = ltf.Id
                        tf.Description = ltf.Description
                        tf.FieldName = ltf.FieldName
                        ' Extended fields get a type built by wrapping an enum member name in "T"
                        ' on each side, so TS_ScriptsExtended becomes "TTS_ScriptsExtendedT".
                        ' These fields are never Multiple.
                        tf.FieldType = String.Format("T{0}T", enumTypeScripts.TS_ScriptsExtended.ToString)
                        tf.SectionType = ltf.SectionType
                        tf.TabIndex = ltf.TabIndex
                        tf.Multiple = False
                        arlTmp.Add(tf)
                    Next
                End If
                If Not arlImg Is Nothing AndAlso arlImg.Length > 0 Then
                    For Each ltf In arlImg
                        tf = New CLS_Template_Fields
                        tf.Id = ltf.Id_Num
                        tf.Description = ltf.Dato_Num
                        tf.FieldName = ltf.Nombre
                        ' Number fields are tagged the same way from TTF_ReadNumber, giving
                        ' "TTTF_ReadNumberT".
                        tf.FieldType = String.Format("T{0}T", enumTypeTemplateField.TTF_ReadNumber.ToString)
                        tf.SectionType = ltf.Tipo_Sec
                        tf.TabIndex = ltf.Idx_Tab
                        tf.Multiple = False
                        arlTmp.Add(tf)
                    Next
                End If
                Return arlTmp
            Catch ex As Exception
                Dim msg As String = String.Format("getTemplateFields(SystemConnectionString):{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Uses the same mapping as the overload above, but through the SimpleHelp_FindBy overloads
        ''' that take no connection string.
        ''' </summary>
        Private Shared Function GetTemplateFieldsES_SimpleHelp(ltfg As CLS_DOC_GRL01, ltfe As CLS_TemplateFieldInfo, ltfimg As CLS_Doc_Num03) As CLS_Template_Field_Collection
            Dim arlTmp As New CLS_Template_Field_Collection, tf As CLS_Template_Fields
            Try
                Dim arlGen() As CLS_DOC_GRL01 = CLS_DOC_GRL01.SimpleHelp_FindBy(ltfg), arlEx As List(Of CLS_TemplateFieldInfo) = New CLS_DOC_CVE02().SimpleHelp_FindBy(ltfe), arlImg() As CLS_Doc_Num03 = CLS_Doc_Num03.SimpleHelp_FindBy(ltfimg)
                If Not arlGen Is Nothing AndAlso arlGen.Length > 0 Then
                    For Each ltf In arlGen
                        tf = New CLS_Template_Fields
                        With tf
                            .Id = ltf.Id_Dato01
                            .Description = ltf.Dato_Gen
                            .FieldName = ltf.Nombre
                            ' Uses the same F_Obs mapping as the connection-string overload; the
                            ' two must be changed together to keep field types consistent.
                            Select Case ltf.F_Obs
                                Case "1"c
                                    .FieldType = "DateTime"
                                Case "2"c
                                    .FieldType = enumTipoDatoExpediente.TDE_Perfil.ToString
                                Case "3"c
                                    .FieldType = enumTipoDatoExpediente.TDE_ANIO.ToString
                                Case Else
                                    .FieldType = "String"
                            End Select
                            .SectionType = ltf.Tipo_Sec
                            .TabIndex = ltf.Idx_Tab
                            .Multiple = IIf(ltf.Multiple = "1", True, False)
                        End With
                        arlTmp.Add(tf)
                    Next
                End If
                If Not arlEx Is Nothing AndAlso arlEx.Count > 0 Then
                    For Each ltf In arlEx
                        tf = New CLS_Template_Fields
                        tf.Id = ltf.Id
                        tf.Description = ltf.Description
                        tf.FieldName = ltf.FieldName
                        ' Uses the same "T" wrapping as the overload above, so both builders tag
                        ' extended fields identically.
                        tf.FieldType = String.Format("T{0}T", enumTypeScripts.TS_ScriptsExtended.ToString)
                        tf.SectionType = ltf.SectionType
                        tf.TabIndex = ltf.TabIndex
                        tf.Multiple = False
                        arlTmp.Add(tf)
                    Next
                End If
                If Not arlImg Is Nothing AndAlso arlImg.Length > 0 Then
                    For Each ltf In arlImg
                        tf = New CLS_Template_Fields
                        tf.Id = ltf.Id_Num
                        tf.Description = ltf.Dato_Num
                        tf.FieldName = ltf.Nombre
                        tf.FieldType = String.Format("T{0}T", enumTypeTemplateField.TTF_ReadNumber.ToString)
                        tf.SectionType = ltf.Tipo_Sec
                        tf.TabIndex = ltf.Idx_Tab
                        tf.Multiple = False
                        arlTmp.Add(tf)
                    Next
                End If
                Return arlTmp
            Catch ex As Exception
                Dim msg As String = String.Format("getTemplateFields(SystemConnectionString):{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

#End Region

        ''' <summary>
        ''' Returns a new collection of the same field objects in ascending TabIndex order, or
        ''' Nothing for a null or empty input. For fields A (TabIndex 3), B (1) and C (2), the
        ''' result is B, C, A.
        ''' </summary>
        Public Shared Function SortFieldsByTabIndex(ByVal Fields As CLS_Template_Field_Collection) As CLS_Template_Field_Collection
            Dim net As New CLS_Template_Field_Collection
            Try
                If Not Fields Is Nothing AndAlso Fields.Count > 0 Then
                    Dim table As New DataTable(NameOf(table)), rows() As DataRow

                    table.Columns.Add("FieldName", GetType(String))
                    table.Columns.Add("TabIndex", GetType(Integer))

                    For Each fld As CLS_Template_Fields In Fields
                        Dim row As DataRow = table.NewRow
                        row.Item("FieldName") = fld.FieldName
                        row.Item("TabIndex") = fld.TabIndex
                        table.Rows.Add(row)
                    Next

                    ' The DataTable carries only the name and tab index. Each sorted row is
                    ' matched back to the first field not yet taken with the same trimmed,
                    ' case-insensitive name and equal TabIndex.
                    rows = table.Select(String.Empty, "TabIndex", DataViewRowState.CurrentRows)

                    If rows.Length > 0 Then
                        For Each r As DataRow In rows
                            For Each fld As CLS_Template_Fields In Fields
                                ' The IndexOf check stops two fields with the same name and
                                ' TabIndex from both mapping to the first one: the second matching
                                ' row skips the field already in net and takes the next. Each row
                                ' scans every field, so the cost grows with the square of the
                                ' count.
                                If r("FieldName").ToString.Trim.ToUpper = fld.FieldName.Trim.ToUpper AndAlso r("TabIndex") = fld.TabIndex AndAlso net.IndexOf(fld) < 0 Then
                                    net.Add(fld)
                                    Exit For
                                End If
                            Next
                        Next
                    End If

                    Return net
                End If
                Return Nothing
            Catch ex As Exception
                Dim msg As String = String.Format("SortFieldsByTabIndex:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Keeps only fields whose BaseField is above zero and orders them by BaseField ascending;
        ''' for BaseField values 0, 2 and 1, the result is the field with 1 and then the field with
        ''' 2. Returns Nothing when the input is null or empty, or has no base fields.
        ''' </summary>
        Public Shared Function getBaseFields(ByVal Fields As CLS_Template_Field_Collection) As CLS_Template_Field_Collection
            Dim net As CLS_Template_Field_Collection
            Try
                If Not Fields Is Nothing AndAlso Fields.Count > 0 Then
                    Dim table As New DataTable

                    ' The column stores the field object itself, so the table can be sorted by
                    ' BaseFieldIndex and each row still hands back the same instance.
                    table.Columns.Add("Item", GetType(CLS_Template_Fields))
                    table.Columns.Add("BaseFieldIndex", GetType(Integer))

                    For Each item As CLS_Template_Fields In Fields
                        If Not item Is Nothing AndAlso item.BaseField > 0 Then
                            Dim row As DataRow = table.NewRow
                            row.Item("Item") = item
                            row.Item("BaseFieldIndex") = item.BaseField
                            table.Rows.Add(row)
                        End If
                    Next

                    If table.Rows.Count > 0 Then
                        net = New CLS_Template_Field_Collection
                        Dim rows() As DataRow = table.Select(String.Empty, "BaseFieldIndex", DataViewRowState.CurrentRows)
                        If rows.Length > 0 Then
                            For Each row As DataRow In rows
                                If Not row("Item") Is Nothing Then net.Add(CType(row("Item"), CLS_Template_Fields))
                            Next
                        End If
                        Return net
                    End If
                End If
                Return Nothing
            Catch ex As Exception
                Dim msg As String = String.Format("getBaseFields:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Keeps only fields whose isMandatory is True, as a new collection of the same objects.
        ''' Returns Nothing when the input is null or empty, or has no mandatory fields.
        ''' </summary>
        Public Shared Function getMadatoryFields(ByVal Fields As CLS_Template_Field_Collection) As CLS_Template_Field_Collection
            Dim net As CLS_Template_Field_Collection
            Try
                If Not Fields Is Nothing AndAlso Fields.Count > 0 Then
                    Dim table As New DataTable

                    table.Columns.Add("Item", GetType(CLS_Template_Fields))

                    For Each item As CLS_Template_Fields In Fields
                        If Not item Is Nothing AndAlso item.isMandatory Then
                            Dim row As DataRow = table.NewRow
                            row.Item("Item") = item
                            table.Rows.Add(row)
                        End If
                    Next

                    If table.Rows.Count > 0 Then
                        net = New CLS_Template_Field_Collection
                        ' Select with no filter or sort returns all current rows; the table serves
                        ' only as a staging list here.
                        Dim rows() As DataRow = table.Select()
                        If rows.Length > 0 Then
                            For Each row As DataRow In rows
                                If Not row("Item") Is Nothing Then net.Add(CType(row("Item"), CLS_Template_Fields))
                            Next
                        End If
                        Return net
                    End If
                End If
                Return Nothing
            Catch ex As Exception
                Dim msg As String = String.Format("getMadatoryFields:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

    End Class

End Namespace
