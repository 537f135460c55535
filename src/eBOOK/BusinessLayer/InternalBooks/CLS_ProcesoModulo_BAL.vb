' Business-layer access to process-module records: every read and write is handed to a data-access
' object created in the constructor, and the connection string lives on that object rather than
' here. Several operations come in overloads that use the stored connection, an explicit
' connection string, or a caller's SqlTransaction. Through IInternalBook the class also describes
' the book's form layout as a list of template fields. A shared helper finds or creates the help
' entry linked to the process-administration book and returns its id.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer


Namespace eBOOK.BusinessLayer.InternalBooks
    Public Class CLS_ProcesoModulo_BAL
        Inherits CLS_InternalBook
        Implements IInternalBook

        ''' <summary>
        ''' Sole path to the database for this class; ConnectionString reads and writes go to it, so
        ''' the property has no storage of its own.
        ''' </summary>
        Protected m_ProcesoModulo_DAL As CLS_ProcesoModulo_DAL

        Sub New()
            MyBase.New()
            m_ProcesoModulo_DAL = New CLS_ProcesoModulo_DAL()
        End Sub

        ''' <summary>
        ''' Pass-through to the data-access object; GetProcesosModulo() without arguments reads this
        ''' value, so it must be set before that call.
        ''' </summary>
        Public Property ConnectionString() As String
            Get
                Return Me.m_ProcesoModulo_DAL.ConnectionString
            End Get
            Set(ByVal Value As String)
                Me.m_ProcesoModulo_DAL.ConnectionString = Value
            End Set
        End Property

#Region "IInternalBook Members"

        ''' <summary>
        ''' Private, so the name is reachable only through the IInternalBook interface; it returns
        ''' the same constant as BookDescription.
        ''' </summary>
        Private ReadOnly Property BookName() As String Implements IInternalBook.BookName
            Get
                Return ADMINISTRACIÓN_DE_PROCESOS
            End Get
        End Property

        ReadOnly Property BookDescription() As String Implements IInternalBook.BookDescription
            Get
                Return ADMINISTRACIÓN_DE_PROCESOS
            End Get
        End Property
        ReadOnly Property Version() As String Implements IInternalBook.Version
            Get
                Return ""
            End Get
        End Property

        ReadOnly Property FixedHeaderTable() As Boolean Implements IInternalBook.FixedHeaderTable
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Builds the four form fields in display order. Each Coord_Y is computed from the
        ''' collection's count before the field is added, so fields stack 21 units apart starting at
        ''' 5. Reordering the blocks moves fields without editing coordinates.
        ''' </summary>
        Public Function GetTemplateFieldStruct() As CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
            Dim fieldCollection As CLS_Template_Field_Collection = New CLS_Template_Field_Collection

            Dim templateField As CLS_Template_Fields
            templateField = New CLS_Template_Fields
            templateField.Description = NOMBRE_PROCESO
            templateField.SectionType = "E"c
            templateField.isMandatory = True
            templateField.FieldType = SQL_DB_TYPE_TEXT
            templateField.FieldName = NOMBRE_PROCESO
            templateField.Coord_X = 5
            ' Count is 0 here, so the first field sits at Y = 5; the later fields land at 26, 47
            ' and 68.
            templateField.Coord_Y = 5 + (fieldCollection.Count * 21)
            templateField.Width = 112
            fieldCollection.Add(templateField)

            templateField = New CLS_Template_Fields
            ' TabIndex steps by 4 across the fields (4, 8, 12); the first field sets no TabIndex
            ' or Length.
            templateField.Description = CODIGO_PROCESO
            templateField.SectionType = "E"c
            templateField.isMandatory = True
            templateField.FieldType = SQL_DB_TYPE_NUMERICO
            templateField.Length = 100
            templateField.TabIndex = 4
            templateField.FieldName = CODIGO_PROCESO
            templateField.Coord_X = 5
            templateField.Coord_Y = 5 + (fieldCollection.Count * 21)
            templateField.Width = 112
            fieldCollection.Add(templateField)

            templateField = New CLS_Template_Fields
            ' Only this field leaves isMandatory unset, and it is the only one given a Length of
            ' 5000 instead of 100.
            templateField.Description = PROCESO_PADRE
            templateField.SectionType = "E"c
            templateField.FieldType = SQL_DB_TYPE_NUMERICO
            templateField.Length = 5000
            templateField.TabIndex = 8
            templateField.FieldName = PROCESO_PADRE
            templateField.Coord_X = 5
            templateField.Coord_Y = 5 + (fieldCollection.Count * 21)
            templateField.Width = 112
            fieldCollection.Add(templateField)

            templateField = New CLS_Template_Fields
            templateField.Description = RESPONSABLE_PROCESO
            templateField.SectionType = "E"c
            templateField.isMandatory = True
            templateField.FieldType = SQL_DB_TYPE_NUMERICO
            templateField.Length = 100
            templateField.TabIndex = 12
            templateField.FieldName = RESPONSABLE_PROCESO
            templateField.Coord_X = 5
            templateField.Coord_Y = 5 + (fieldCollection.Count * 21)
            templateField.Width = 112
            fieldCollection.Add(templateField)

            Return fieldCollection
        End Function

#End Region

        ''' <summary>
        ''' Both GetEntityObject overloads return whatever the data-access object builds for the id;
        ''' no check is made here.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_ProcesoModulo_Info
            Return Me.m_ProcesoModulo_DAL.GetEntityObject(Id)
        End Function

        Public Function GetEntityObject(ByVal Id As Integer, ByVal ConnectionString As String) As CLS_ProcesoModulo_Info
            Return Me.m_ProcesoModulo_DAL.GetEntityObject(Id, ConnectionString)
        End Function

        ''' <summary>
        ''' Uses the stored ConnectionString and goes straight to the data layer, without the global
        ''' connection check the other overload makes.
        ''' </summary>
        Public Function GetProcesosModulo() As DataTable
            Return Me.m_ProcesoModulo_DAL.GetProcesosModulo(Me.ConnectionString)
        End Function

        Public Function GetProcesosModulo(ByVal ConnectionString As String) As DataTable
            ' The query runs only when the global connection flag equals Ok; otherwise the method
            ' returns Nothing, so callers must handle a missing table.
            If LORVAVEX.PROCNASA.GLOBAL.ConnectionExistsDbMinetra = LORVAVEX.CLS_ENUMERATORS.eBoolean.Ok Then
                Return Me.m_ProcesoModulo_DAL.GetProcesosModulo(ConnectionString)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' The three GetId overloads differ only in how the data layer is reached: default
        ''' connection, explicit connection string, or an open transaction.
        ''' </summary>
        Public Function GetId(ByVal NotificationCode As String) As Integer
            Return Me.m_ProcesoModulo_DAL.GetId(NotificationCode)
        End Function

        Public Function GetId(ByVal NotificationCode As String, ByVal ConnectionString As String) As Integer
            Return Me.m_ProcesoModulo_DAL.GetId(NotificationCode, ConnectionString)
        End Function

        Public Function GetId(ByVal NotificationCode As String, ByVal Transact As SqlClient.SqlTransaction) As Integer
            Return Me.m_ProcesoModulo_DAL.GetId(NotificationCode, Transact)
        End Function

        ''' <summary>
        ''' Existence means an id greater than zero, so a returned 0 or negative id counts as not
        ''' found.
        ''' </summary>
        Public Function ProcesoModuloExists(ByVal NotificationCode As String) As Boolean
            Return GetId(NotificationCode) > 0
        End Function

        Public Function ProcesoModuloExists(ByVal NotificationCode As String, ByVal ConnectionString As String) As Boolean
            Return GetId(NotificationCode, ConnectionString) > 0
        End Function

        Public Function ProcesoModuloExists(ByVal NotificationCode As String, ByVal Transact As SqlClient.SqlTransaction) As Boolean
            Return GetId(NotificationCode, Transact) > 0
        End Function

        ''' <summary>
        ''' Id 0 selects insert and returns the data layer's insert result. Any other Id, negative
        ''' included, selects update, which returns the entity's own Id when at least one row
        ''' changed and 0 otherwise. For example, Id 7 with one updated row returns 7, and with none
        ''' returns 0.
        ''' </summary>
        Public Function Save(ByVal EntityObject As CLS_ProcesoModulo_Info) As Integer
            Try
                If Not EntityObject Is Nothing Then
                    With EntityObject
                        If .Id = 0 Then
                            Return Me.m_ProcesoModulo_DAL.Insert(EntityObject)
                        Else
                            Return If(Me.m_ProcesoModulo_DAL.Update(EntityObject) > 0, .Id, 0)
                        End If
                    End With
                Else
                    ' This throw sits inside the Try, so the Catch below wraps it again with the
                    ' save-error text; the caller sees both resource messages combined.
                    Throw New Exception(String.Concat(mHelp.GetString("CLS_Common_BAL_ErrorObjetoEntidadNull"), "ProcesoModulo"))
                End If
            Catch m_Exception As Exception
                ' Every failure, from validation or the data layer, surfaces as a plain Exception
                ' whose text is the formatted save-error message; the caught exception is not
                ' attached as InnerException.
                Throw New Exception(String.Format(mHelp.GetString("CLS_Common_BAL_ErrorMetodoSave"), m_Exception.Message))
            End Try
        End Function

        ''' <summary>
        ''' Same insert-or-update rule and error wrapping as the first Save, against the given
        ''' connection string.
        ''' </summary>
        Public Function Save(ByVal EntityObject As CLS_ProcesoModulo_Info, ByVal ConnectionString As String) As Integer
            Try
                If Not EntityObject Is Nothing Then
                    With EntityObject
                        If .Id = 0 Then
                            Return Me.m_ProcesoModulo_DAL.Insert(EntityObject, ConnectionString)
                        Else
                            Return If(Me.m_ProcesoModulo_DAL.Update(EntityObject, ConnectionString) > 0, .Id, 0)
                        End If
                    End With
                Else
                    Throw New Exception(String.Concat(mHelp.GetString("CLS_Common_BAL_ErrorObjetoEntidadNull"), "ProcesoModulo"))
                End If
            Catch m_Exception As Exception
                Throw New Exception(String.Format(mHelp.GetString("CLS_Common_BAL_ErrorMetodoSave"), m_Exception.Message))
            End Try
        End Function

        ''' <summary>
        ''' Same rule, run inside the caller's transaction so the write commits or rolls back with
        ''' the rest of that work.
        ''' </summary>
        Public Function Save(ByVal EntityObject As CLS_ProcesoModulo_Info, ByVal Transact As SqlClient.SqlTransaction) As Integer
            Try
                If Not EntityObject Is Nothing Then
                    With EntityObject
                        If .Id = 0 Then
                            Return Me.m_ProcesoModulo_DAL.Insert(EntityObject, Transact)
                        Else
                            Return If(Me.m_ProcesoModulo_DAL.Update(EntityObject, Transact) > 0, .Id, 0)
                        End If
                    End With
                Else
                    Throw New Exception(String.Concat(mHelp.GetString("CLS_Common_BAL_ErrorObjetoEntidadNull"), "ProcesoModulo"))
                End If
            Catch m_Exception As Exception
                Throw New Exception(String.Format(mHelp.GetString("CLS_Common_BAL_ErrorMetodoSave"), m_Exception.Message))
            End Try
        End Function

        ''' <summary>
        ''' Shared, so it needs no instance or connection string of its own. It returns 0 when the
        ''' process-administration book is missing or its Id is not positive. Otherwise it reuses a
        ''' help entry whose description matches the help-code title, or saves a new one and returns
        ''' the new id.
        ''' </summary>
        Public Shared Function GetorCreateHelpProcessCode() As Integer
            Try
                Dim book = New CLS_Book
                Dim bookInfo = book.GetBook(ADMINISTRACIÓN_DE_PROCESOS)
                If Not bookInfo Is Nothing AndAlso bookInfo.Id > 0 Then
                    Dim helpBal = New CLS_HELP
                    Dim searchHelp = New CLS_TabEstInfo
                    searchHelp.Description = TITLE_CODIGO_AYUDA_PROCESO
                    Dim helpList = helpBal.FindBy(searchHelp)
                    Dim myHelpId As Integer
                    If Not helpList Is Nothing AndAlso helpList.Count > 0 Then
                        ' When several help entries match the description, only the first one is
                        ' used.
                        myHelpId = helpList.Item(0).Id
                    Else
                        With searchHelp
                            .Field1 = NOMBRE_PROCESO
                            .Field2 = CODIGO_PROCESO
                            .Field3 = PROCESO_PADRE
                            ' The code appends the book's id to the hyperlink constant; for a book
                            ' with Id 12, the text "12" is added to the constant's value.
                            .Code = HYPERLINK_CODIGO_AYUDA_PROCESO & bookInfo.Id.ToString
                            .Header1 = TITLE_CODIGO_AYUDA_PROCESO
                            .Header2 = NOMBRE_PROCESO
                            .Header3 = CODIGO_PROCESO
                            ' The new help entry points at the book's header table, so it lists
                            ' rows of that table under the three headers set above.
                            .TableName = bookInfo.HeaderTableName
                            myHelpId = helpBal.Save(searchHelp)
                        End With
                    End If
                    Return myHelpId
                End If
                Return 0
            Catch m_Exception As Exception
                Throw m_Exception
            End Try
        End Function

    End Class



End Namespace
