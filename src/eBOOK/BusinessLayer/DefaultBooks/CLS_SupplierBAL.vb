' Business logic for the supplier book: it reads and saves supplier records through
' CLS_SupplierDAO, and finds or creates the default configuration the book needs, which is a
' subset, an integrador with its subset link and users tab, and a help lookup. The
' ConnectionString property is stored on the DAO field, and every data method copies it into a
' fresh DAO, so it must be set before any read or save. GetOrCreateDefaultIntegrador calls
' GetOrCreateDefaultSubset, and both need the book registered under BookName. The two
' GetBookStructure methods build the definitions of the supplier book and its users book.
Option Strict Off
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports System.Web
Imports System.ServiceModel
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.Client
Namespace eBook.BusinessLayer.DefaultBooks

    Public Class CLS_SupplierBAL
        Inherits CLS_BaseDefaultBook

        ''' <summary>
        ''' Registered book name: it is the key for the book id lookups in the Get-or-create methods
        ''' and the help lookup, and it is what Book_Name returns.
        ''' </summary>
        Public Const BookName As String = "eSupplier"
        ''' <summary>
        ''' Code under which the default integrador is looked up and saved; a stored record with
        ''' this code and a positive Id is reused instead of created.
        ''' </summary>
        Public Const m_DefaultIntegradorCode As String = "eIntegradorProveedores"
        ''' <summary>
        ''' Code under which the default subset is looked up and saved.
        ''' </summary>
        Public Const m_DefaultSubsetCode As String = "eSubconjuntoProveedores"

        ''' <summary>
        ''' Only holder of the connection string behind ConnectionString; Save swaps in a new
        ''' instance that carries the same string.
        ''' </summary>
        Private DAO As CLS_SupplierDAO = New CLS_SupplierDAO()

        ''' <summary>
        ''' Has no storage of its own: get and set go straight to the DAO field.
        ''' </summary>
        Public Property ConnectionString As String
            Get
                Return DAO.ConnectionString
            End Get
            Set(value As String)
                DAO.ConnectionString = value
            End Set
        End Property

        Public Const TemplateVersion As String = "4.1.5.9"

#Region "CRUDF"

        Public Function GetSupplier(Id As Integer) As CLS_SupplierInfo
            ' Each read builds its own DAO and copies the current connection string into it.
            Dim tmpDAO As New CLS_SupplierDAO With {.ConnectionString = Me.ConnectionString}
            Return tmpDAO.GetEntityObject(Id)
        End Function

        Public Function GetEntityObjectByRfc(Rfc As String) As CLS_SupplierInfo
            Dim tmpDAO As New CLS_SupplierDAO With {.ConnectionString = Me.ConnectionString}
            Return tmpDAO.GetEntityObjectByRfc(Rfc:=Rfc)
        End Function

        Public Function GetSuppliers() As List(Of CLS_SupplierInfo)
            Dim tmpDAO As New CLS_SupplierDAO With {.ConnectionString = Me.ConnectionString}
            Return tmpDAO.GetEntityObjects()
        End Function

        Public Function UpdateObservacion(id As Integer, observ As String) As Integer
            Dim tmpDAO As New CLS_SupplierDAO With {.ConnectionString = Me.ConnectionString}
            Return tmpDAO.UpdateObservacion(id, observ)
        End Function

        ''' <summary>
        ''' An Id of 0 marks a new supplier and goes to Insert; any other Id goes to Update, and the
        ''' DAO's return value is passed back.
        ''' </summary>
        Public Function Save(SupplierInfo As CLS_SupplierInfo) As Integer
            Try
                ' The initializer reads Me.ConnectionString from the old DAO before the field is
                ' replaced, so the new DAO keeps the same connection string.
                Me.DAO = New CLS_SupplierDAO With {.ConnectionString = Me.ConnectionString}
                If SupplierInfo.Id = 0 Then
                    Return Me.DAO.Insert(SupplierInfo)
                Else
                    Return Me.DAO.Update(SupplierInfo)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function FindBy(SupplierInfo As CLS_SupplierInfo) As List(Of CLS_SupplierInfo)
            Dim tmpDAO As New CLS_SupplierDAO With {.ConnectionString = Me.ConnectionString}
            Return tmpDAO.FindBy(SupplierInfo:=SupplierInfo)
        End Function

        ''' <summary>
        ''' The DAO gets only the transaction and no connection string, so the query runs inside the
        ''' caller's transaction.
        ''' </summary>
        Public Function FindBy(SupplierInfo As CLS_SupplierInfo, Transaction As PROCNASA.DataAccess.CLS_SqlCommandWithTransaction) As List(Of CLS_SupplierInfo)
            Dim tmpDAO As New CLS_SupplierDAO With {.Transaction = Transaction}
            Return tmpDAO.FindBy(SupplierInfo:=SupplierInfo)
        End Function

#End Region

        ''' <summary>
        ''' Returns the subset stored under m_DefaultSubsetCode. Otherwise it creates one bound to
        ''' the supplier book, with edit, new, email, Excel and preview enabled. If GetId gives 0 or
        ''' less for the book, nothing is saved and the Nothing set on the next line is returned.
        ''' </summary>
        Public Function GetOrCreateDefaultSubset() As CLS_SubsetInfo
            GetOrCreateDefaultSubset = Nothing
            Dim subBal As CLS_SubSet = New CLS_SubSet
            Dim subsetinfo As CLS_SubsetInfo = subBal.GetSubSetConfiguration(m_DefaultSubsetCode)
            If subsetinfo IsNot Nothing Then
                Return subsetinfo
            Else
                Dim mBookId As Integer = 0

                Dim mBookBAL As New CLS_Book
                mBookId = mBookBAL.GetId(BookName)

                If mBookId > 0 Then
                    subsetinfo = New CLS_SubsetInfo
                    With subsetinfo
                        .AllowEdit = True
                        .AllowNew = True
                        .Code = m_DefaultSubsetCode
                        .DisplayEmailButton = True
                        .DisplayExcelButton = True
                        .DisplayPreviewButton = True
                        .SourceId = mBookId
                        .SourceType = CLS_SubsetInfo.eSubSetSourceType.Normal
                        .Title = "S. de Proveedores"
                        ' Save's return value becomes the Id, so the caller receives the subset
                        ' with its stored Id.
                        .Id = subBal.Save(subsetinfo)
                    End With
                    Return subsetinfo
                End If
            End If

        End Function

        ''' <summary>
        ''' Finds the default integrador or creates it together with its subset link and its users
        ''' tab. When BookName has no book id above 0, nothing is created and the function returns
        ''' Nothing, the default value.
        ''' </summary>
        Public Function GetOrCreateDefaultIntegrador() As CLS_IntegradorConfigInfo
            Dim mTabConf As CLS_IntegradorPestanasInfo = Nothing
            Dim mIntegBal As New CLS_IntegradorConfigBAL

            Dim mIntegInfo As CLS_IntegradorConfigInfo = mIntegBal.GetEntityObject(m_DefaultIntegradorCode)
            ' A record found with Id 0 or less counts as missing; that same object is then filled
            ' in and saved instead of a new one.
            If mIntegInfo IsNot Nothing AndAlso mIntegInfo.Id > 0 Then
                Return mIntegInfo
            Else
                'Create
                Dim mBookId As Integer = 0
                Dim mParentTabBookId As Integer = 0
                Dim mBookBAL As New CLS_Book
                Dim subsetinfo As CLS_SubsetInfo

                'Create Integrador

                mBookId = mBookBAL.GetId(BookName)

                If mBookId > 0 Then
                    If mIntegInfo Is Nothing Then
                        mIntegInfo = New CLS_IntegradorConfigInfo
                    End If
                    With mIntegInfo
                        .BookId = mBookId
                        .Clave = m_DefaultIntegradorCode
                        .Descripcion = "Integrador de proveedores"
                        .Nombre = "Integración de proveedores"
                        .UsarAgenda = True
                        ' The integrador is saved first because its new Id is needed below for the
                        ' subset link and the tab.
                        .Id = mIntegBal.Save(mIntegInfo)
                    End With
                    'Create Subset
                    subsetinfo = GetOrCreateDefaultSubset()
                    Dim CLS_SubConjuntosIntegradorBAL As New CLS_SubConjuntosIntegradorBAL
                    ' Link row that ties the default subset to this integrador by their Ids and
                    ' stores the subset title as its name.
                    Dim itemsubset As New CLS_SubConjuntosIntegradorInfo With {.IntegradorId = mIntegInfo.Id, .SubconjuntoId = subsetinfo.Id, .SubconjuntoName = subsetinfo.Title}
                    CLS_SubConjuntosIntegradorBAL.Save(itemsubset)
                    'Create Tabs
                    mParentTabBookId = mBookBAL.GetId(Suppliers.BookName)

                    If mParentTabBookId > 0 Then
                        Dim tabBAL As New CLS_IntegradorPestanasBAL
                        mTabConf = New CLS_IntegradorPestanasInfo With {.BookId = mParentTabBookId, .IdConfiguracion = mIntegInfo.Id}
                        ' Searches by BookId and IdConfiguracion, and the tab is saved only when
                        ' no match exists, so repeated runs do not add a second tab for the same
                        ' pair.
                        Dim tabList = tabBAL.FindBy(mTabConf)
                        If tabList Is Nothing OrElse tabList.Count <= 0 Then
                            With mTabConf
                                .BookId = mParentTabBookId
                                .IdConfiguracion = mIntegInfo.Id
                                ' First tab, a child relation in which users rows point to their
                                ' supplier through the Id_Proveedor field.
                                .OrderIndex = 1
                                .PageDescription = "Usuarios"
                                .PageName = "eSupplierUsers"
                                .RelationFieldName = "Id_Proveedor"
                                .RelationType = CLS_IntegradorPestanasInfo.eRelationType.Child
                                tabBAL.Save(mTabConf)
                            End With
                        End If

                    End If

                    Return mIntegInfo
                End If


            End If
        End Function

        ''' <summary>
        ''' Builds the supplier book definition: folios start at 1, the status is Closed, and the
        ''' template uses the Client field collection with TemplateVersion.
        ''' </summary>
        Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            Dim BookStructure As CLS_BookStructure
            Try
                ' Fixed tag given to the CLS_BookStructure constructor along with the assembly
                ' name, book info and template.
                Dim MinetraTag As String = "pIJICIMggwgbQgC"

                Dim BookInfo As New CLS_BookInfo
                BookInfo.ActualFolio = 1
                BookInfo.InitialFolio = 1
                ' Needs [GLOBAL].gUsuario to be set; any failure here is caught and wrapped like
                ' the rest of the block.
                BookInfo.LastUser = [GLOBAL].gUsuario.Login
                BookInfo.Name = BookName
                BookInfo.Description = "Book para manejo de proveedores"
                BookInfo.Status = CLS_BookInfo.eStatus.Closed

                Dim BookTemplate As New CLS_Template
                BookTemplate.Description = "Template for Suppliers"
                BookTemplate.Fields = Client.ClientsFieldCollection()
                BookTemplate.Version = TemplateVersion
                BookStructure = New CLS_BookStructure(AssemblyName, BookInfo, MinetraTag, BookTemplate)
            Catch ex As Exception
                ' Any failure is written to the console and rethrown as a plain Exception whose
                ' text includes the original message.
                Dim ErrorDescription As String = String.Format("Error getting VAM BookStructure - ""{0}""", ex.Message)
                Console.WriteLine(ErrorDescription)
                Throw New Exception(ErrorDescription)
            End Try
            Return BookStructure
        End Function

        ''' <summary>
        ''' Same construction as GetBookStructure, but for the Suppliers.BookName users book, using
        ''' the EndUser field collection and a fixed template version of its own.
        ''' </summary>
        Public Function GetBookStructureSupplierUsers(AssemblyName As String) As CLS_BookStructure
            Dim BookStructure As CLS_BookStructure
            Try
                Dim MinetraTag As String = "pIJICIMgwgkDQgR"

                Dim BookInfo As New CLS_BookInfo
                BookInfo.ActualFolio = 1
                BookInfo.InitialFolio = 1
                BookInfo.LastUser = [GLOBAL].gUsuario.Login
                BookInfo.Name = Suppliers.BookName
                BookInfo.Description = "Book para manejo de usuarios de proveedores"
                BookInfo.Status = CLS_BookInfo.eStatus.Closed

                Dim BookTemplate As New CLS_Template
                BookTemplate.Description = "Template for Suppliers users"
                BookTemplate.Fields = EndUser.EndUserFieldCollection()
                BookTemplate.Version = "4.1.1.2"
                BookStructure = New CLS_BookStructure(AssemblyName, BookInfo, MinetraTag, BookTemplate)
            Catch ex As Exception
                Dim ErrorDescription As String = String.Format("Error getting VAM BookStructure - ""{0}""", ex.Message)
                Console.WriteLine(ErrorDescription)
                Throw New Exception(ErrorDescription)
            End Try
            Return BookStructure
        End Function

        Public Shared Function VerifyData() As Boolean
            Dim Result As Boolean
            Return Result
        End Function
        ''' <summary>
        ''' Returns the Id of the help (TabEst) entry for suppliers and creates the entry the first
        ''' time. The entry is matched only by its Description.
        ''' </summary>
        Public Shared Function GetSupplierHelpConfiguration() As Integer
            Try
                Dim book As BusinessLayer.CLS_Book = New BusinessLayer.CLS_Book
                Dim objBook As CLS_BookInfo = book.GetBook(BookName)
                ' If the book Id is 0 or less, no branch returns, so the function gives 0, the
                ' Integer default.
                If objBook.Id > 0 Then

                    Dim objHelp As New CLS_HELP
                    Dim objTabEstInfo As New CLS_TabEstInfo
                    objTabEstInfo.Description = DataBaseFieldName.eSupplierFields.eSupplier_ConfigHelp.descripcion

                    Dim lstTabs As List(Of CLS_TabEstInfo) = objHelp.FindBy(objTabEstInfo)
                    If lstTabs IsNot Nothing AndAlso lstTabs.Count > 0 Then
                        ' When several entries share the description, the first one in the list is
                        ' used.
                        Return lstTabs(0).Id
                    Else
                        objTabEstInfo.Field1 = DataBaseFieldName.eSupplierFields.CFDI.RFC
                        objTabEstInfo.Field2 = DataBaseFieldName.eSupplierFields.RazonSocial
                        ' The code embeds the book id; for book Id 12 it is
                        ' "Template=12;Query=NULL".
                        objTabEstInfo.Code = String.Format("Template={0};Query=NULL", objBook.Id.ToString)
                        objTabEstInfo.Header1 = DataBaseFieldName.eSupplierFields.CFDI.RFC
                        objTabEstInfo.Header2 = DataBaseFieldName.eSupplierFields.RazonSocial
                        objTabEstInfo.TableName = objBook.HeaderTableName
                        ' The new entry shows RFC and RazonSocial as its two columns, reads from
                        ' the book's header table, and returns what Save returns.
                        Return objHelp.Save(objTabEstInfo)
                    End If
                End If

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Gives the base class this book's registered name.
        ''' </summary>
        Public Overrides ReadOnly Property Book_Name As String
            Get
                Return BookName
            End Get
        End Property
        Public Overrides Sub VerifyHelpinFields()

        End Sub
    End Class
End Namespace
