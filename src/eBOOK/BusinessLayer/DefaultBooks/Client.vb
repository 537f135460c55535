' Business logic for the client book (eClient): it defines the template fields and book structure
' used to register the book, attaches lookup helps to some of those fields, and creates the
' default integrator, schedule and subset records tied to it. Client reads and writes pass
' straight through to one CLS_ClientDAL per instance, whose connection string is set through
' ConnectionString. The Shared methods build their own CLS_Book, help and BAL objects instead, so
' they do not see that connection string. Each GetOrCreate method looks a record up by a fixed
' description or code and inserts it only when nothing is found, so repeat runs find what an
' earlier run stored. GetOrCreateDefaultIntegrador calls the schedule and subset creators, so one
' call can create all three records. Several methods catch errors, log a Spanish message to the
' console and rethrow a new Exception carrying only that message text.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.PROCNASA.[GLOBAL]

Namespace eBOOK.BusinessLayer.DefaultBooks
''' <summary>
''' Client book on top of CLS_BaseDefaultBook: instance members wrap CLS_ClientDAL, while Shared
''' members build template metadata and catalog helps without needing an instance.
''' </summary>
Public Class Client
    Inherits eBook.BusinessLayer.DefaultBooks.CLS_BaseDefaultBook

#Region "Variables"
    ''' <summary>
    ''' Used as the lookup key for CLS_Book.GetId and GetBook, as the template description and as
    ''' the header table name, so changing it detaches this class from any book already registered
    ''' under the old value.
    ''' </summary>
    Public Const BookName As String = "eClient" 'Defines el nombre del libro
    ''' <summary>
    ''' Lookup key for the integrator record; GetOrCreateDefaultIntegrador searches by it before
    ''' creating, so changing it makes the next call create a second integrator instead of finding
    ''' the first.
    ''' </summary>
    Public Const m_DefaultIntegradorCode As String = "eIntegradorClientes"
    ''' <summary>
    ''' Lookup key used by GetOrCreateDefaultSubset in the same find-or-create way, so it must stay
    ''' stable once records exist.
    ''' </summary>
    Public Const m_DefaultSubsetCode As String = "eSubconjuntoClientes"
    ''' <summary>
    ''' Schedule lookup key; GetOrCreateDefaultSchedule searches for it and stores it as the Code of
    ''' a new schedule, so a later search finds that schedule.
    ''' </summary>
    Public Const m_DefaultScheduleCode As String = "eAgendaCRM"
    ''' <summary>
    ''' GetClientsBookStructure writes this same text twice as literals, once for the book and once
    ''' for the template, so a version change has to be made in all three places to keep them equal.
    ''' </summary>
    Public Const TemplateVersion As String = "4.7.0.8"
    'CLS_ClientDAL
    Private m_ClientDAL As New eBOOK.DataLayer.DefaultBooks.CLS_ClientDAL


    ''' <summary>
    ''' Satisfies the base class contract by returning the BookName constant, so base-class code and
    ''' the Shared methods here agree on the same book key.
    ''' </summary>
    Public Overrides ReadOnly Property Book_Name As String
        Get
            Return Client.BookName
        End Get
    End Property


#End Region

#Region "Properties"
    ''' <summary>
    ''' Setting this changes only this instance's m_ClientDAL; the Shared methods create their own
    ''' data objects and never read it.
    ''' </summary>
    Property ConnectionString As String
        Get
            Return m_ClientDAL.ConnectionString
        End Get
        Set(ByVal value As String)
            ' Any instance method called after this assignment queries through the new connection
            ' string, so set it before the first read.
            m_ClientDAL.ConnectionString = value
        End Set
    End Property
#End Region

#Region "Functions & Subs"
    ''' <summary>
    ''' verifica y crea un helpin ligado a los campos necesarios
    ''' de este libro por default
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub VerifyHelpinFields()

        ' Both steps share one Try, so a failure in the country part skips the state part, and the
        ' Catch wraps the error in a message that starts "Error en VerifyHelpinFields.".
        Try

            'Helpin paises para campo CveCveCta
            Dim CountryHelpinId As Integer = BusinessLayer.DefaultBooks.Country.GetOrCreateHelp()
            ' The help ids above are resolved before the book is read, so the country and state
            ' helps are created even when no matching template field is found below.
            Dim db As New CLS_Book
            ' Needs the eClient book to be registered; its TemplateId selects which template's
            ' fields are searched in both lookups below.
            Dim PeopleBook As eBook.EntityObjects.CLS_BookInfo = db.GetBook(Client.BookName)
            Dim Fields As eBook.BusinessLayer.CLS_Template_Fields
            Fields = New eBook.BusinessLayer.CLS_Template_Fields()
            Fields.FieldName = "CveCveCta"
            Fields.SectionType = "E"
            ' The probe object carries the name, section and template that FindBy matches on; it
            ' is not saved.
            Fields.TemplateId = PeopleBook.TemplateId
            Dim lista As eBook.BusinessLayer.CLS_Template_Field_Collection
            lista = eBook.BusinessLayer.CLS_Template_Fields.FindBy(Fields)
            ' When the template has no CveCveCta field, nothing is changed and the method
            ' continues with Moneda.
            If lista IsNot Nothing AndAlso lista.Count > 0 Then
                Fields = lista.Item(0)
                ' Only an empty HelpId (0) is filled, so a help assigned earlier is never
                ' overwritten and running this again changes nothing.
                If Fields.HelpId = 0 Then
                    Fields.HelpId = CountryHelpinId
                    ' Save persists the field fetched from the collection (item 0), not the probe
                    ' object built above, because Fields was replaced by the found item.
                    Fields.Save()
                End If
            End If

            'Helpin estados para campo Moneda
            Dim StateHelpIn As Integer = BusinessLayer.DefaultBooks.State.GetOrCreateHelp()
            ' A fresh probe is needed because Fields now refers to the saved CveCveCta field;
            ' reusing it would change that record.
            Fields = New eBook.BusinessLayer.CLS_Template_Fields()
            Fields.FieldName = "Moneda"
            Fields.SectionType = "E"
            Fields.TemplateId = PeopleBook.TemplateId
            lista = eBook.BusinessLayer.CLS_Template_Fields.FindBy(Fields)
            If lista IsNot Nothing AndAlso lista.Count > 0 Then
                Fields = lista.Item(0)
                If Fields.HelpId = 0 Then
                    ' Making CveCveCta the parent and filtering on the state table's country
                    ' column lets the Moneda list show only rows matching the value chosen in
                    ' CveCveCta, so CveCveCta has to keep that name in the template.
                    Fields.ParentField = "CveCveCta"
                    Fields.FilterField = eBOOK.DataLayer.DefaultBooks.State.CountryIdField
                    Fields.HelpId = StateHelpIn
                    Fields.Save()
                End If
            End If

        Catch ex As Exception
            ' The message keeps only ex.Message; the original exception is not passed on as an
            ' inner exception, so callers see just this text.
            Dim msg As String = String.Format("Error en VerifyHelpinFields. {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try


    End Sub
    ''' <summary>
    ''' Obtiene o crea una busqueda ligada para darse de alta en el catalogo
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetOrCreateHelp() As Integer

        ' Finds or creates the client search help: the help is keyed by its Description, and a new
        ' one points at the book's header table and filters it with a "BookId = n" code.
        Dim DBbook As New CLS_Book
        ' When eClient is not registered, GetId yields 0 or less, nothing is looked up or
        ' inserted, and the function returns HelpId's default of 0.
        Dim BookId As Integer = DBbook.GetId(Client.BookName)
        ' The table name is read even when BookId is 0, before the check below.
        Dim tablename As String = eBOOK.DataLayer.Functions.GetHeaderTableName(Client.BookName)
        Dim HelpId As Integer
        If BookId > 0 Then

            Dim daoHelp As New eBook.DataLayer.CLS_HELP
            Dim ObjectHelp As New CLS_TabEstInfo
            ObjectHelp.Description = "AyudaBusquedaClientes"
            ' Only Description is set on the probe, so any help already stored under
            ' "AyudaBusquedaClientes" is returned as is, whatever its fields and table.
            Dim OLista As List(Of CLS_TabEstInfo) = daoHelp.FindBy(ObjectHelp)
            If OLista IsNot Nothing AndAlso OLista.Count > 0 Then
                ' If several helps share the description, the first one in the returned list wins.
                HelpId = OLista(0).Id
            Else
                ObjectHelp.Field1 = "CtaCliente"
                ' For a book id of 7 this stores the text "BookId = 7".
                ObjectHelp.Code = String.Format("BookId = {0}", BookId.ToString)
                ObjectHelp.Header1 = "Num. Control"
                ObjectHelp.TableName = tablename
                ' Insert's return value is taken as the new help id; unlike GetOrCreateRFCHelp
                ' this function has no Try, so errors reach the caller unwrapped.
                HelpId = daoHelp.Insert(ObjectHelp)

            End If
        End If
        ' Returns 0 when the book is missing; GetOrCreateDefaultSchedule stores this value as
        ' Help1Id.
        Return HelpId

    End Function

    ''' <summary>
    ''' Same find-or-create pattern as GetOrCreateHelp under the description
    ''' "AyudaBusquedaClientesRFC", but with two columns and its errors wrapped with the method
    ''' name.
    ''' </summary>
    Public Shared Function GetOrCreateRFCHelp() As Integer
        Try


            Dim DBbook As New CLS_Book
            Dim BookId As Integer = DBbook.GetId(Client.BookName)
            Dim tablename As String = eBOOK.DataLayer.Functions.GetHeaderTableName(Client.BookName)
            Dim HelpId As Integer
            If BookId > 0 Then

                Dim daoHelp As New eBook.DataLayer.CLS_HELP
                Dim ObjectHelp As New CLS_TabEstInfo
                ' The description is the only key, so the two helps are told apart solely by their
                ' description texts.
                ObjectHelp.Description = "AyudaBusquedaClientesRFC"
                Dim OLista As List(Of CLS_TabEstInfo) = daoHelp.FindBy(ObjectHelp)
                If OLista IsNot Nothing AndAlso OLista.Count > 0 Then
                    HelpId = OLista(0).Id
                Else
                    ' Columns are RFC first and CtaCliente second; both names must match the
                    ' template fields built in ClientsFieldCollection.
                    ObjectHelp.Field1 = "RFC"
                    ObjectHelp.Field2 = "CtaCliente"
                    ObjectHelp.Code = String.Format("BookId = {0}", BookId.ToString)
                    ObjectHelp.Header1 = "RFC"
                    ObjectHelp.Header2 = "Cliente"
                    ObjectHelp.TableName = tablename
                    HelpId = daoHelp.Insert(ObjectHelp)

                End If
            End If
            ' Returns 0 when eClient is not registered, as in GetOrCreateHelp.
            Return HelpId
        Catch ex As Exception
            Dim msg As String = String.Format("Error en GetOrCreateRFCHelp. {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try

    End Function

    ''' <summary>
    ''' With an Integer argument, VB resolves to this Long overload by widening, not to the String
    ''' RFC overload.
    ''' </summary>
    Public Function GetClient(ByVal Id As Long) As CLS_ClientInfo
        Return m_ClientDAL.GetClient(Id)
    End Function


    ''' <summary>
    ''' obtiene todo el catalogo de clientes
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetClients() As List(Of CLS_ClientInfo)
        ' Returns whatever list the data layer builds; no filtering happens here.
        Return m_ClientDAL.GetClients()
    End Function

    ''' <summary>
    ''' Passes the id and text to the data layer and returns its integer result unchanged.
    ''' </summary>
    Public Function UpdateObservacion(ByVal id As Integer, ByVal observ As String) As Integer
        Return m_ClientDAL.UpdateObservacion(id, observ)
    End Function


    ''' <summary>
    ''' The String overload looks the client up by RFC; GetClient(RFC, ID) further down takes both
    ''' keys.
    ''' </summary>
    Public Function GetClient(ByVal RFC As String) As CLS_ClientInfo
        Return m_ClientDAL.GetClient(RFC)
    End Function

    ''' <summary>
    ''' Existence is decided by RFC alone, so two clients with the same RFC cannot be told apart by
    ''' this check.
    ''' </summary>
    Public Function ClientExists(ByVal RFC As String) As Boolean
        Return m_ClientDAL.ClientExists(RFC)
    End Function
#End Region

#Region "Metodos de ADD"
    ''' <summary>
    ''' Insert-or-update chosen by Id: an Id of 0 means a new record, any other value is treated as
    ''' an existing row to update.
    ''' </summary>
    Public Function Save(ByVal Client As CLS_ClientInfo) As Integer
        Try
            If Client IsNot Nothing Then
                ' For example a CLS_ClientInfo with Id 0 goes to Insert and the DAL's return value
                ' is passed back; with Id 35 it goes to Update instead.
                If Client.Id = 0 Then
                    Return m_ClientDAL.Insert(Client)
                Else
                    Return m_ClientDAL.Update(Client)
                End If
            Else
                ' This throw is caught by the Catch below, so the caller receives "Error al
                ' Guardar. No se ha definido el objeto a guardar".
                Throw New Exception("No se ha definido el objeto a guardar")
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("Error al Guardar. {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try


    End Function


    ''' <summary>
    ''' The same field name is passed as both the second and third argument of GetBindingId,
    ''' together with the eClient book key.
    ''' </summary>
    Public Function GetBindingTable(ByVal FieldName As String) As Integer
        Return New eBook.DataLayer.CLS_TAB_EST().GetBindingId(Client.BookName, FieldName, FieldName)
    End Function


    ''' <summary>
    ''' Builds the complete header-section ("E") field list for a new client template in memory;
    ''' nothing is saved here, though the help ids on CodigoBanco_SAT and CveEjecutivoVenta are
    ''' resolved while the list is built.
    ''' </summary>
    Public Shared Function ClientsFieldCollection() As eBook.BusinessLayer.CLS_Template_Field_Collection
        Try

            ' Add order is the order of the returned collection; TabIndex and the coordinates, not
            ' the position, set tab order and placement.
            Dim FieldCollection As New eBook.BusinessLayer.CLS_Template_Field_Collection()
            Dim field As New eBook.BusinessLayer.CLS_Template_Fields()

            'info clasificacion internacional
            field = New eBook.BusinessLayer.CLS_Template_Fields()
            ' Coord_X/Coord_Y place each control; the fields below sit in columns at X 0, 325, 538
            ' and 600 (a few at 601), with most rows 20 units apart.
            field.BaseField = 0
            field.Coord_X = 0
            field.Coord_Y = 0
            field.Description = "Clave Tipo Moneda SAT"
            field.FieldName = "CveMonedaSAT"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = False
            field.Length = 255
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 0
            field.Width = 112
            field.Hide = True
            ' Hide = True still adds the field to the template; only its display flag differs.
            FieldCollection.Add(field)
            '
            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.BaseField = 0
            field.Coord_X = 0
            field.Coord_Y = 0
            field.Description = "Id_Transaction"
            field.FieldName = "Id_Transaction"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = False
            field.Length = 255
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 0
            field.Width = 112
            field.Hide = True
            FieldCollection.Add(field)
            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.BaseField = 0
            field.Coord_X = 0
            field.Coord_Y = 0
            field.Description = "Tax ID Inter SAT"
            field.FieldName = "Tax_ID_Inter"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = False
            field.Length = 255
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 0
            field.Width = 112
            field.Hide = True
            FieldCollection.Add(field)

            ' RFC is the only field with BaseField 1; GetClient(RFC), ClientExists and the RFC
            ' search help all look clients up by this field name.
            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.BaseField = 1
            field.Coord_X = 0
            field.Coord_Y = 0
            field.Description = "RFC"
            field.Documentation = "Registro Federal del Contribuyente"
            field.FieldName = "RFC"
            field.FieldType = FieldTypeEnum.Texto
            ' Mandatory with Length 20; SpecialValidation holds a semicolon-separated text that is
            ' stored as is.
            field.isMandatory = True
            field.Length = 20
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.SpecialValidation = "Obligatorio;Motivo cancelacion DIOT"
            field.TabIndex = 0
            field.Width = 112
            FieldCollection.Add(field)

            ' CtaCliente is the column shown by GetOrCreateHelp, the second column of the RFC
            ' help, and the value column read by GetNextClientCode, so its name must stay in step
            ' with those methods.
            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.BaseField = 0
            field.Coord_X = 0
            field.Coord_Y = 20
            field.Description = "Cliente"
            field.Documentation = "Razon Social para información al SAT"
            field.FieldName = "CtaCliente"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = True
            field.Length = 300
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 4
            field.Width = 437
            FieldCollection.Add(field)

            ' CteDes is the only field with BaseField 2.
            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.BaseField = 2
            field.Coord_X = 0
            field.Coord_Y = 40
            field.Description = "Nombre Comercial"
            field.Documentation = "Nombre con el que el cliente es conocido en el mercado"
            field.FieldName = "CteDes"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = True
            field.Length = 300
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 8
            field.Width = 437
            FieldCollection.Add(field)

            ' From here on BaseField is not set, so these fields keep whatever default
            ' CLS_Template_Fields gives it.
            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 0
            field.Coord_Y = 60
            field.Description = "CteCont"
            field.Documentation = "CteCont"
            field.FieldName = "CteCont"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = True
            field.Length = 500
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 12
            field.Width = 437
            FieldCollection.Add(field)

            ' TabIndex values do not follow the vertical order: CteTer at Y 120 gets 32, while
            ' CteCiu above it gets 24.
            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 325
            field.Coord_Y = 120
            field.Description = "Cve de Zona"
            field.Documentation = "Cve de Zona"
            field.FieldName = "CteTer"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = True
            field.Length = 300
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 32
            field.Width = 112
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 325
            field.Coord_Y = 100
            field.Description = "Cuidad"
            field.Documentation = "Cuidad"
            field.FieldName = "CteCiu"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = False
            field.Length = 300
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 24
            field.Width = 112
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 0
            field.Coord_Y = 80
            field.Description = "Fraccionamiento"
            field.Documentation = "Fraccionamiento"
            field.FieldName = "Fraccionamiento"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = False
            field.Length = 300
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 16
            field.Width = 437
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 0
            field.Coord_Y = 100
            field.Description = "Estado"
            field.Documentation = "Estado"
            field.FieldName = "Estado"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = True
            field.Length = 300
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 20
            field.Width = 200
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 0
            field.Coord_Y = 120
            field.Description = "Area"
            field.Documentation = "Area"
            field.FieldName = "Area"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = False
            field.Length = 300
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 28
            field.Width = 200
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 0
            field.Coord_Y = 140
            field.Description = "CodPos"
            field.Documentation = "CodPos"
            field.FieldName = "CodPos"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = True
            field.Length = 300
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 36
            field.Width = 200
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 0
            field.Coord_Y = 160
            field.Description = "DisReg"
            field.Documentation = "DisReg"
            field.FieldName = "DisReg"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = True
            field.Length = 300
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 44
            field.Width = 200
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 0
            field.Coord_Y = 180
            field.Description = "Pais"
            field.Documentation = "Pais"
            field.FieldName = "Pais"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = True
            field.Length = 300
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 52
            field.Width = 200
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 325
            field.Coord_Y = 140
            field.Description = "Cve sector"
            field.Documentation = "Cve sector"
            field.FieldName = "Sector"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = True
            field.Length = 100
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 40
            field.Width = 112
            FieldCollection.Add(field)

            ' TextHelp fields expect a help list, but no HelpId is set for this one here.
            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 600
            field.Coord_Y = 20
            field.Description = "Categoria"
            field.Documentation = "CatVen"
            field.FieldName = "CatVen"
            field.FieldType = FieldTypeEnum.TextHelp
            field.isMandatory = False
            field.Length = 100
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 42
            field.Width = 112
            FieldCollection.Add(field)

            ' ActualizaChecka is set only on this field and on CveEjecutivoVenta.
            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 600
            field.Coord_Y = 40
            field.Description = "Mot. Baja Cliente"
            field.Documentation = "MotBalCte"
            field.FieldName = "MotBalCte"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = False
            field.ActualizaChecka = True
            field.Length = 100
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 44
            field.Width = 112
            FieldCollection.Add(field)

            ' Mandatory and explicitly visible, unlike most fields at X 538 and 600, which are
            ' hidden.
            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 600
            field.Coord_Y = 60
            field.Description = "LimiteCred"
            field.Documentation = "LimiteCred"
            field.FieldName = "LimiteCred"
            field.FieldType = FieldTypeEnum.TextHelp
            field.isMandatory = True
            field.Hide = False
            field.Length = 100
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 46
            field.Width = 112
            FieldCollection.Add(field)

            'CteOldRfc = CTAOldRfc
            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 325
            field.Coord_Y = 160
            field.Description = "CteOldRfc"
            field.Documentation = "CteOldRfc"
            field.FieldName = "CteOldRfc"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = False
            field.Length = 100
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 48
            field.Width = 112
            FieldCollection.Add(field)


            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 325
            field.Coord_Y = 180
            field.Description = "OtraPersona"
            field.Documentation = "OtraPersona"
            field.FieldName = "OtraPersona"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = False
            field.Length = 100
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 56
            field.Width = 112
            FieldCollection.Add(field)

            ' IsEmail is set only on this field, which is also mandatory.
            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 0
            field.Coord_Y = 201
            field.Description = "Email"
            field.Documentation = "Email"
            field.FieldName = "Email"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = True
            field.IsEmail = True
            field.Length = 500
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 60
            field.Width = 437
            FieldCollection.Add(field)

            ' Observacion and Alias below share the same coordinates (0, 320); both are hidden.
            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 0
            field.Coord_Y = 320
            field.Description = "Observacion"
            field.Documentation = "Observacion"
            field.FieldName = "Observacion"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = False
            field.Length = 255
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 255
            field.Width = 500
            field.Hide = True
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 0
            field.Coord_Y = 320
            field.Description = "Alias"
            field.Documentation = "Alias"
            field.FieldName = "Alias"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = False
            field.Hide = True
            field.Length = 250
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 62
            field.Width = 500
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 538
            field.Coord_Y = 0
            field.Description = "No. Exterior"
            field.Documentation = "Razon Social para información al SAT"
            field.FieldName = "CteNum"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = False
            field.Length = 50
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 65
            field.Width = 112
            field.Hide = True
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 538
            field.Coord_Y = 20
            field.Description = "No. Interior"
            field.Documentation = "Razon Social para información al SAT"
            field.FieldName = "CteInt"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = False
            field.Length = 50
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 70
            field.Width = 112
            field.Hide = True
            FieldCollection.Add(field)

            ' Read-only with a length of 4 and no Width.
            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 538
            field.Coord_Y = 40
            field.Description = "ClaveInterna"
            field.Documentation = "Clave (Id) Publica del cliente"
            field.FieldName = "ClaveInterna"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = False
            field.Hide = True
            field.Length = 4
            field.Letter = String.Empty
            field.Read_Only = True
            field.SectionType = "E"
            field.TabIndex = 75
            FieldCollection.Add(field)

            ' DefaultValue is assigned twice with the same value 0; the second assignment leaves
            ' it unchanged.
            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 538
            field.Coord_Y = 60
            field.DefaultValue = 0
            field.Description = "Actualizado"
            field.Documentation = "Ultima actualizacion"
            field.DefaultValue = 0
            field.FieldName = "Actualiza"
            field.FieldType = FieldTypeEnum.RadioButton
            field.isMandatory = False
            field.Hide = True
            field.Length = 50
            field.Letter = "L"
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 80
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 538
            field.Coord_Y = 80
            field.DefaultValue = 1
            field.Description = "Registro Activo"
            field.Documentation = "Registro Activo"
            field.FieldName = "RegistroActivo"
            field.FieldType = FieldTypeEnum.RadioButton
            field.isMandatory = False
            field.Hide = True
            field.Length = 50
            field.Letter = "B"
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 85
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 538
            field.Coord_Y = 100
            field.DefaultValue = 0
            field.Description = "Contador de Addendas"
            field.Documentation = "Contador de Addendas"
            field.FieldName = "CTA_ADDENDA"
            field.FieldType = FieldTypeEnum.RadioButton
            field.isMandatory = False
            field.Hide = True
            field.Length = 50
            field.Letter = "N"
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 90
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 538
            field.Coord_Y = 120
            field.DefaultValue = 0
            field.Description = "Notificadores"
            field.Documentation = "Notificadores"
            field.FieldName = "ClienteNotificador"
            field.FieldType = FieldTypeEnum.RadioButton
            field.isMandatory = False
            field.Hide = True
            field.Length = 50
            field.Letter = "N"
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 95
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 538
            field.Coord_Y = 140
            field.DefaultValue = 0
            field.Description = "Cta Hold"
            field.Documentation = "Cta Hold"
            field.FieldName = "IsHold"
            field.FieldType = FieldTypeEnum.RadioButton
            field.isMandatory = False
            field.Hide = True
            field.Length = 50
            field.Letter = "B"
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 100
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 538
            field.Coord_Y = 160
            field.DefaultValue = 0
            field.Description = "Codigo del Sistema"
            field.Documentation = "Codigo del Sistema"
            field.FieldName = "COD_SISTEMA"
            field.FieldType = FieldTypeEnum.RadioButton
            field.isMandatory = False
            field.Hide = True
            field.Length = 50
            field.Letter = "C"
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 105
            FieldCollection.Add(field)

            ' VerifyHelpinFields finds this field by the name CveCveCta and attaches the country
            ' help to it, so renaming it breaks that link.
            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 538
            field.Coord_Y = 180
            field.Description = "Pais"
            field.Documentation = "Tipo de Cambio"
            field.FieldName = "CveCveCta"
            field.FieldType = FieldTypeEnum.RadioButton
            field.isMandatory = False
            field.Hide = True
            field.Length = 100
            field.Letter = "D"
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 110
            FieldCollection.Add(field)

            ' VerifyHelpinFields finds Moneda by name, gives it the state help and makes CveCveCta
            ' its parent field.
            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 538
            field.Coord_Y = 200
            field.Description = "DisReg"
            field.Documentation = "Moneda"
            field.FieldName = "Moneda"
            field.FieldType = FieldTypeEnum.RadioButton
            field.isMandatory = False
            field.Hide = True
            field.Length = 100
            field.Letter = "L"
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 115
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 538
            field.Coord_Y = 220
            field.Description = "CtaNumCue"
            field.Documentation = "CtaNumCue"
            field.FieldName = "CtaNumCue"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = False
            field.Hide = True
            field.Length = 100
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 120
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 538
            field.Coord_Y = 240
            field.Description = "DtoSBGAStd"
            field.Documentation = "Descuento a servicios de A&B Buffet"
            field.FieldName = "DtoSBGAStd"
            field.FieldType = FieldTypeEnum.RadioButton
            field.isMandatory = False
            field.Hide = True
            field.Length = 50
            field.Letter = "N"
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 125
            FieldCollection.Add(field)

            ' cxcCampo_CveCtaContable later finds this field by name, attaches the account help
            ' and sets Hide to False, so it starts hidden here.
            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 538
            field.Coord_Y = 400
            field.Description = "Descuento SBGA"
            field.Documentation = "Descuento a servicios de A&B Buffet"
            field.FieldName = "CTADtoSBGA"
            field.FieldType = FieldTypeEnum.TextHelp
            field.isMandatory = False
            field.Hide = True
            field.Length = 50
            field.Letter = "N"
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 130
            FieldCollection.Add(field)
            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 538
            field.Coord_Y = 280
            field.Description = "Pagina web"
            field.Documentation = "Pagina web"
            field.FieldName = "PageWeb"
            field.FieldType = FieldTypeEnum.TextHelp
            field.isMandatory = False
            field.Hide = True
            field.Length = 50
            field.Letter = "N"
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 125
            FieldCollection.Add(field)
            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 538
            field.Coord_Y = 300
            field.Description = "Secuencia"
            field.Documentation = "Secuencia"
            field.FieldName = "sec_logo"
            field.FieldType = FieldTypeEnum.TextHelp
            field.isMandatory = False
            field.Hide = True
            field.Length = 100
            field.Letter = "N"
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 125
            FieldCollection.Add(field)
            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 600
            field.Coord_Y = 0
            field.Description = "Tipo Cliente"
            field.Documentation = "Tipo Cliente"
            field.FieldName = "TipoCliente"
            field.FieldType = FieldTypeEnum.RadioButton
            field.isMandatory = False
            field.Hide = False
            field.Length = 50
            field.Letter = "O"
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 125
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 600
            field.Coord_Y = 155
            field.Description = "Cta. Recibe facturas"
            field.Documentation = "Cta. Recibe Facturas"
            field.FieldName = "RecibeFacturas"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = False
            field.Hide = True
            field.Length = 50
            field.Width = 200
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 120
            FieldCollection.Add(field)
            ' Unlike the other fields, this one gets its help id at build time from
            ' GetHelpCatalogoBancosSAT, which may insert a help record and returns 0 when the bank
            ' book does not exist.
            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 600
            field.Coord_Y = 175
            field.Description = "Codigo Banco SAT"
            field.Documentation = "Codigo Banco SAT"
            field.FieldName = "CodigoBanco_SAT"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = False
            field.Hide = True
            field.Length = 50
            field.Letter = "N"
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 125
            field.HelpId = GetHelpCatalogoBancosSAT()
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 600
            field.Coord_Y = 195
            field.Description = "Nombre Banco SAT"
            field.Documentation = "Nombre Banco SAT"
            field.FieldName = "Nombre_Banco_SAT"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = False
            field.Hide = True
            field.Length = 150
            field.Width = 300
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 120
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 601
            field.Coord_Y = 93
            field.Description = "Cta. Contpaq"
            field.Documentation = "Cta. Contpaq"
            field.FieldName = "Cta_Contpaq"
            field.FieldType = FieldTypeEnum.TextHelp
            field.isMandatory = False
            field.Hide = True
            field.Length = 50
            field.Letter = "A"
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 145
            FieldCollection.Add(field)
            'NUEVOS CONTPAQ
            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 601
            field.Coord_Y = 114
            field.Description = "Campo 1 CONTPAQ"
            field.Documentation = "Campo 1 (Extra)"
            field.FieldName = "Campo1CONTPAQ"
            field.FieldType = FieldTypeEnum.TextHelp
            field.isMandatory = False
            field.Hide = True
            field.Length = 50
            field.Letter = "A"
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 150
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 601
            field.Coord_Y = 134
            field.Description = "Campo 2 CONTPAQ"
            field.Documentation = "Campo 2 (Extra)"
            field.FieldName = "Campo2CONTPAQ"
            field.FieldType = FieldTypeEnum.TextHelp
            field.isMandatory = False
            field.Hide = True
            field.Length = 50
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 155
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 600
            field.Coord_Y = 80
            field.Description = "SegmentoNV"
            field.Documentation = "Segmento NV"
            field.FieldName = "SegmentoNV"
            field.FieldType = FieldTypeEnum.TextHelp
            field.isMandatory = False
            field.Hide = False
            field.Length = 10
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 160
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 600
            field.Coord_Y = 123
            field.Description = "Bodega prods. Contratacion"
            field.Documentation = "Bodega prods. Contratacion"
            field.FieldName = "Bodega_Contratacion"
            field.FieldType = "ETurismo"
            field.DefaultValue = "ENACON"
            field.isMandatory = False
            field.Hide = False
            field.Length = 10
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 165
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 600
            field.Coord_Y = 101
            field.Description = "Bodega prods. Compra"
            field.Documentation = "Bodega prods. Compra"
            field.FieldName = "Bodega_Compra"
            field.FieldType = FieldTypeEnum.TextHelp
            field.DefaultValue = String.Empty
            field.isMandatory = False
            field.Hide = False
            field.Length = 10
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 165
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 601
            field.Coord_Y = 214
            field.Description = "Bodega prods. No Contratacion"
            field.Documentation = "Bodega prods. No Contratacion"
            field.FieldName = "Bodega_NoContratacion"
            field.FieldType = FieldTypeEnum.TextHelp
            field.DefaultValue = String.Empty
            field.isMandatory = False
            field.Hide = False
            field.Length = 10
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 165
            FieldCollection.Add(field)

            ' Only a few properties are set on Comentarios and NombreC; the rest keep the
            ' CLS_Template_Fields defaults.
            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Description = "Comentarios"
            field.SectionType = "E"
            field.FieldType = FieldTypeEnum.Texto
            field.Length = 50
            field.TabIndex = 304
            field.FieldName = "Comentarios"
            field.Coord_X = 597
            field.Coord_Y = 334
            field.Width = 112
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 538
            field.Coord_Y = 400
            field.Description = "Afiliado STAC"
            field.Documentation = "Afiliado STAC"
            field.FieldName = "CTAAfiliadoSTAC"
            field.FieldType = FieldTypeEnum.TextHelp
            field.isMandatory = False
            field.Hide = True
            field.Length = 50
            field.Letter = "N"
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 130
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 538
            field.Coord_Y = 400
            field.Description = "IdMedioCobroSiro"
            field.Documentation = "IdMedioCobroSiro"
            field.FieldName = "IdMedioCobroSiro"
            field.FieldType = FieldTypeEnum.TextHelp
            field.isMandatory = False
            field.Hide = True
            field.Length = 50
            field.Letter = "A"
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 130
            FieldCollection.Add(field)


            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Description = "NombreC"
            field.SectionType = "E"
            field.FieldType = FieldTypeEnum.Texto
            field.Length = 100
            field.TabIndex = 134
            field.FieldName = "NombreC"
            field.Coord_X = 538
            field.Coord_Y = 421
            field.Width = 112
            FieldCollection.Add(field)

            ' The object initializer sets every property of this field explicitly, including
            ' isKeyField, BindingField, View and PageIndex; its HelpId is fetched from
            ' CLS_EjecutivoVentasBAL while the initializer runs.
            field = New eBook.BusinessLayer.CLS_Template_Fields With {
                .FieldName = "CveEjecutivoVenta",
                .Description = "Cve. Ejecutivo",
                .isMandatory = False,
                .SectionType = "E",
                .ParentField = String.Empty,
                .FilterField = String.Empty,
                .BindingField = "CveEjecutivoVenta",
                .isKeyField = True,
                .FieldType = FieldTypeEnum.TextHelp,
                .Hide = False,
                .ActualizaChecka = True,
                .isPassword = False,
                .PasswordTable = 0,
                .Length = 50,
                .Validation = String.Empty,
                .TabIndex = 152,
                .BaseField = 0,
                .WebService = String.Empty,
                .Unique = False,
                .Multiple = False,
                .Formula = String.Empty,
                .Letter = String.Empty,
                .CalculationOrder = 0,
                .Read_Only = False,
                .Definitive = False,
                .Documentation = String.Empty,
                .SpecialValidation = String.Empty,
                .SpecialFunction = String.Empty,
                .AutomaticSpecialFunction = False,
                .View = eFieldView.EList,
                .DefaultValue = String.Empty,
                .HourType = False,
                .PageIndex = eFieldPageIndex.Page1,
                .Coord_X = 955,
                .Coord_Y = 2,
                .Width = 112,
                .isTotalizable = False,
                .MultiLine = False,
                .HelpId = CLS_EjecutivoVentasBAL.GetOrCreateHelpCveEjecutivo()
           }
            FieldCollection.Add(field)

            field = New eBook.BusinessLayer.CLS_Template_Fields()
            field.Coord_X = 538
            field.Coord_Y = 442
            field.Description = "Mandar a Dayscript"
            field.Documentation = "Mandar a Dayscript"
            field.FieldName = "MandarDayscript"
            field.FieldType = FieldTypeEnum.Texto
            field.isMandatory = False
            field.Hide = True
            field.Length = 100
            field.Letter = String.Empty
            field.Read_Only = False
            field.SectionType = "E"
            field.TabIndex = 156
            field.Width = 112
            FieldCollection.Add(field)
            ' The collection is returned only when every field has been built; a failure in either
            ' help call aborts the whole list.
            Return FieldCollection

        Catch ex As Exception
            ' The message starts with "Error al Obtener Coleccion de Campos."; the original
            ' exception type is not kept.
            Dim msg As String = String.Format("Error al Obtener Coleccion de Campos. {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try


    End Function

    ''' <summary>
    ''' Finds or creates the bank catalog help for the eBancosSAT book, keyed by the description
    ''' "AyudaCatalogoDeBancosDelSAT".
    ''' </summary>
    Public Shared Function GetHelpCatalogoBancosSAT() As Integer
        Try
            Dim BookDB As New CLS_Book
            ' The help is built only when the bank book is registered with an Id above 0.
            Dim BooksCoreBook As eBook.EntityObjects.CLS_BookInfo = BookDB.GetBook("eBancosSAT")

            ' If the book is missing, no branch returns a value and the function yields Integer's
            ' default of 0, which ClientsFieldCollection then stores as HelpId.
            If BooksCoreBook IsNot Nothing AndAlso BooksCoreBook.Id > 0 Then
                Dim hp As New eBook.BusinessLayer.CLS_HELP
                Dim ht As New CLS_TabEstInfo
                ht.Description = "AyudaCatalogoDeBancosDelSAT"
                ' Reusing ht as the probe means the new help keeps the same description, so the
                ' next call finds it.
                Dim HtList As List(Of CLS_TabEstInfo) = hp.FindBy(ht)
                If HtList IsNot Nothing AndAlso HtList.Count > 0 Then
                    Return HtList.Item(0).Id
                Else

                    ht.Field1 = "ClaveInterna"
                    ht.Field2 = "Descripcion"
                    ht.Header1 = "ClaveInterna"
                    ht.Header2 = "Descripcion"
                    ht.TableName = BooksCoreBook.HeaderTableName
                    ' For a bank book with Id 12 the code becomes "LIBRO=12", a different format
                    ' from the "BookId = n" code used by the client helps.
                    ht.Code = "LIBRO=" & BooksCoreBook.Id.ToString
                    ht.Status = eBOOK.EntityObjects.CLS_TabEstInfo.eStatus.Activo
                    ' Unlike the client helps, this uses Save rather than Insert and sets Status
                    ' to Activo explicitly; Save's return value is the help id.
                    Return hp.Save(ht)
                End If
            End If

        Catch ex As Exception
            ' Rethrows the same exception object with no message added.
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Assembles the description used to register the client book: book header data, a template
    ''' with the field list from ClientsFieldCollection, a version string and the caller's assembly
    ''' name.
    ''' </summary>
    Public Function GetClientsBookStructure(ByVal AssemblyName As String) As eBook.BusinessLayer.CLS_BookStructure
        Try
            ' Same literal as the TemplateVersion constant; the book version and the template
            ' version are set to the same text.
            Dim VersionDellibro As String = "4.7.0.8"
            Dim bookInfo As New eBook.EntityObjects.CLS_BookInfo
            bookInfo.ActualFolio = 1
            bookInfo.InitialFolio = 1
            ' Reads the login of the global current user, so a user must be set before this is
            ' called.
            bookInfo.LastUser = gUsuario.Login
            bookInfo.Name = Client.BookName
            bookInfo.Description = "Clientes"
            ' The header table gets the book's own name, which is the same literal
            ' GetNextClientCode passes to GetLastAssignedKey.
            bookInfo.HeaderTableName = Client.BookName
            bookInfo.Status = eBook.EntityObjects.CLS_BookInfo.eStatus.Libro
            ' The process name and its parameter list are stored as plain text; the list is
            ' comma-separated with "@" prefixes.
            bookInfo.MandatoryProcess = "PR_TRA_InsertAvion"
            bookInfo.MandatoryParameters = "@Campania,@Cliente,@Importe,@TipoCambio,@Moneda,@Campo,@Folio,@TemplateId,@TemplateVersion,@FieldName,@ParentValue"

            Dim Template As New eBook.BusinessLayer.CLS_Template()
            Template.Description = Client.BookName
            ' Building the field list here runs the help lookups in ClientsFieldCollection, so
            ' this method can touch the database before the structure is returned.
            Template.Fields = Client.ClientsFieldCollection()
            Template.Version = "4.7.0.8"

            ' Argument order is assembly name, book info, version, template.
            Return New eBook.BusinessLayer.CLS_BookStructure(AssemblyName, bookInfo, VersionDellibro, Template)
        Catch ex As Exception
            ' The message prefix is "Error al Obtener estrutura de libro."; the original exception
            ' is not attached.
            Dim msg As String = String.Format("Error al Obtener estrutura de libro. {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try

    End Function


    ''' <summary>
    ''' Returns the DAL's DataTable unchanged.
    ''' </summary>
    Public Function GetSimpleHelpTable() As DataTable
        Return m_ClientDAL.GetSimpleHelpTable()
    End Function

    ''' <summary>
    ''' Filters by the given key text inside the DAL.
    ''' </summary>
    Public Function GetClientsByClave(ByVal Clave As String) As DataTable
        Return m_ClientDAL.GetClientsByClave(Clave)
    End Function

    ''' <summary>
    ''' The probe's filled properties are passed to the DAL search; errors are logged and the same
    ''' exception is rethrown.
    ''' </summary>
    Public Function FindBy(ByVal Client As eBOOK.EntityObjects.DefaultBooks.CLS_ClientInfo) As List(Of CLS_ClientInfo)
        Try
            Return m_ClientDAL.FindBy(Client)
        Catch ex As Exception
            Console.WriteLine(String.Format("Error al Obtener los clientes. {0}", ex.Message))
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Runs the same search inside an open SQL transaction, so callers can read clients within a
    ''' unit of work they control.
    ''' </summary>
    Public Function FindBy(ByVal Client As eBOOK.EntityObjects.DefaultBooks.CLS_ClientInfo, ByVal Transaction As LORVAVEX.PROCNASA.DataAccess.CLS_SqlCommandWithTransaction) As List(Of CLS_ClientInfo)
        Try
            Return m_ClientDAL.FindBy(Client, Transaction)
        Catch ex As Exception
            Console.WriteLine(String.Format("Error al Obtener los clientes. {0}", ex.Message))
            Throw ex
        End Try


    End Function


    ''' <summary>
    ''' Hands all rows to the DAL in one call and returns its success flag.
    ''' </summary>
    Public Function UpdateClientTree(ByVal Rows() As DataRow) As Boolean
        Return m_ClientDAL.UpdateClientTree(Rows)
    End Function

    ''' <summary>
    ''' Hands out the next client code from the CtaCliente of the last client in eClient. It reads over
    ''' CONFIG.SystemConnectionString, not this class's ConnectionString, and being Shared it needs
    ''' no instance.
    ''' </summary>
    Public Shared Function GetNextClientCode() As String
        Try
            ' Table "eClient", key column "Id" and value column "CtaCliente" are passed as
            ' literals; the result is an Object that may be Nothing, DBNull or a value.
            Dim Result As Object = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLFunctions.GetLastAssignedKey("eClient", "Id", "CtaCliente", CONFIG.SystemConnectionString)
            Dim UltimoNumControl As Integer
            ' A Nothing result skips both branches and reaches the throw below.
            If Result IsNot Nothing Then
                ' An empty result gives "1", which is not padded to four digits as the numeric
                ' path is.
                If IsDBNull(Result) Then
                    Return "1"
                ElseIf IsNumeric(Result) Then
                    ' CType to Integer accepts numeric strings, so a stored "0041" becomes 41 and
                    ' then 42.
                    UltimoNumControl = CType(Result, Integer) + 1
                    ' From 10000 on, and also when the result is not numeric, no branch returns,
                    ' so the exception below is raised instead of a code.
                    If UltimoNumControl < 10000 Then

                        ' 42 becomes "0042"; 9998 yields "9999", the largest code this path can
                        ' return.
                        Return UltimoNumControl.ToString("0000")
                    End If

                End If
            End If
            Throw New Exception("No se pudo generar el siguiente clientecod")
        Catch ex As Exception
            ' The inner throw ends up as "Error al Obtener consecutivo de programaciones. No se
            ' pudo generar el siguiente clientecod".
            Dim msg As String = String.Format("Error al Obtener consecutivo de programaciones. {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try



    End Function

    ''' <summary>
    ''' All twelve filters go to the DAL in the same order; how empty strings or zero ids are
    ''' treated is decided there.
    ''' </summary>
    Public Function GetSimpleSearchTable(ByVal ComercialName As String, ByVal RFC As String, ByVal Code As String, ByVal CoreBusinessId As Integer, ByVal ExecutiveId As Integer, ByVal MarketSegmentId As Integer, ByVal StatusId As Integer, ByVal ContactName As String, ByVal CountryId As Integer, ByVal StateId As Integer, ByVal Phone As String, ByVal CampainId As Integer) As DataTable
        Return m_ClientDAL.GetSimpleSearchTable(ComercialName, RFC, Code, CoreBusinessId, ExecutiveId, MarketSegmentId, StatusId, ContactName, CountryId, StateId, Phone, CampainId)
    End Function

    ''' <summary>
    ''' Passes the hotel id and date range straight through to the DAL.
    ''' </summary>
    Public Function GetClientTreeProduction(ByVal HotelId As Integer, ByVal InitialDate As Date, ByVal FinalDate As Date) As DataTable
        Return m_ClientDAL.GetClientTreeProduction(HotelId, InitialDate, FinalDate)
    End Function

    Public Function GetSimpleTreeReport() As DataTable
        Return m_ClientDAL.GetSimpleTreeReport()
    End Function

    ''' <summary>
    ''' Passes the close date, hotel and both statistic codes through unchanged.
    ''' </summary>
    Public Function GetStatisticReport(ByVal CloseDate As Date, ByVal HotelId As Integer, ByVal StatCode1 As String, ByVal StatCode2 As String) As DataTable
        Return m_ClientDAL.GetStatisticReport(CloseDate, HotelId, StatCode1, StatCode2)
    End Function

    ''' <summary>
    ''' Returns the stored integrator for m_DefaultIntegradorCode or creates one; creation also
    ''' creates or finds the schedule and subset, links them, and adds the Programaciones tab. It
    ''' returns Nothing when eClient is not registered.
    ''' </summary>
    Public Function GetOrCreateDefaultIntegrador() As CLS_IntegradorConfigInfo
        Dim ToReturn As CLS_IntegradorConfigInfo = Nothing
        Dim DaoIntegrador As New CLS_IntegradorConfigBAL
        ' Only an object with Id above 0 counts as existing; an object returned with Id 0 is
        ' reused below and filled in.
        Dim DaoIntegradorEO As CLS_IntegradorConfigInfo = DaoIntegrador.GetEntityObject(Client.m_DefaultIntegradorCode)
        If DaoIntegradorEO IsNot Nothing AndAlso DaoIntegradorEO.Id > 0 Then
            ToReturn = DaoIntegradorEO
        Else
            Dim BookDB As New CLS_Book
            Dim ProdBookid As Integer = BookDB.GetId(Client.BookName)
            ' Creation needs the client book id; without it nothing is created and Nothing is
            ' returned.
            If ProdBookid > 0 Then
                Dim CreatedSchedule As CLS_ScheduleConfigInfo
                ' The schedule has to exist before the integrator is saved because its Id goes
                ' into ScheduleId; this relies on GetOrCreateDefaultSchedule returning an object,
                ' which it does only when the Cat_Sch_CRM book exists.
                CreatedSchedule = GetOrCreateDefaultSchedule()
                ' A non-null object with Id 0 is kept and overwritten rather than replaced.
                If DaoIntegradorEO Is Nothing Then
                    DaoIntegradorEO = New CLS_IntegradorConfigInfo
                End If
                DaoIntegradorEO.BookId = ProdBookid
                DaoIntegradorEO.Clave = Client.m_DefaultIntegradorCode
                DaoIntegradorEO.Descripcion = "Integrador de Clientes"
                DaoIntegradorEO.Nombre = "Integrador Clientes"
                DaoIntegradorEO.ScheduleId = CreatedSchedule.Id
                DaoIntegradorEO.UsarAgenda = True
                ' The id from Save is written back because the subset link and the tab below both
                ' need it.
                DaoIntegradorEO.Id = DaoIntegrador.Save(DaoIntegradorEO)

                ' crear el subconjunto
                Dim Subset As CLS_SubsetInfo = GetOrCreateDefaultSubset()

                ' ligar el subconjunto con el integrador
                Dim DaoIntSubSet As New CLS_SubConjuntosIntegradorBAL
                ' Subset.Id and Title are read directly; GetOrCreateDefaultSubset makes its own
                ' check that the client book is registered, the same check already passed here.
                Dim ObjIntSubSet As New CLS_SubConjuntosIntegradorInfo With {
                    .IntegradorId = DaoIntegradorEO.Id,
                    .SubconjuntoId = Subset.Id,
                    .SubconjuntoName = Subset.Title
                }
                DaoIntSubSet.Save(ObjIntSubSet)

                ' agregar la pestaña de programaciones al catalogo de clientes
                Dim ProgramacionesBookIt As Integer = BookDB.GetId(Cat_Sch_Progs.BookName)

                ' The tab is added only when the Programaciones book is registered; otherwise the
                ' integrator is still returned, just without that tab.
                If ProgramacionesBookIt > 0 Then
                    Dim DaoIntegradorPestana As New CLS_IntegradorPestanasBAL
                    Dim IntegradorPestanaEO As New CLS_IntegradorPestanasInfo With {
                        .BookId = ProgramacionesBookIt,
                        .IdConfiguracion = DaoIntegradorEO.Id
                    }
                    ' Searching by book and configuration id prevents adding the same tab twice to
                    ' this integrator.
                    Dim Lista As List(Of CLS_IntegradorPestanasInfo) = DaoIntegradorPestana.FindBy(IntegradorPestanaEO)
                    If Lista Is Nothing OrElse Lista.Count <= 0 Then
                        ' These two values repeat what the initializer already set; the remaining
                        ' properties are filled only for the new tab.
                        IntegradorPestanaEO.BookId = ProgramacionesBookIt
                        IntegradorPestanaEO.IdConfiguracion = DaoIntegradorEO.Id
                        IntegradorPestanaEO.OrderIndex = 1
                        IntegradorPestanaEO.PageDescription = "Programaciones"
                        IntegradorPestanaEO.PageName = "eProgramaciones"
                        IntegradorPestanaEO.RelationFieldName = "CtaReferencia"
                        IntegradorPestanaEO.RelationType = CLS_IntegradorPestanasInfo.eRelationType.Campo
                        DaoIntegradorPestana.Save(IntegradorPestanaEO)
                    End If
                End If

                ' The integrator is returned even if the tab step was skipped.
                ToReturn = DaoIntegradorEO
            End If
        End If
        ' Nothing here when eClient is not registered.
        Return ToReturn
    End Function

    ''' <summary>
    ''' Finds the schedule stored under m_DefaultScheduleCode or creates it on the Cat_Sch_CRM book;
    ''' returns Nothing when that book is not registered.
    ''' </summary>
    Public Function GetOrCreateDefaultSchedule() As CLS_ScheduleConfigInfo
        Dim schedule As CLS_ScheduleConfigInfo = Nothing
        Dim BAL As New CLS_ScheduleConfigBAL
        ' Any non-null result counts as found; its Id is not checked, unlike the integrator
        ' lookup.
        Dim ScheduleEO As CLS_ScheduleConfigInfo = BAL.GetScheduleConfig(Client.m_DefaultScheduleCode)
        If ScheduleEO IsNot Nothing Then
            schedule = ScheduleEO
        Else
            Dim cBook As New CLS_Book
            ' The schedule belongs to the CRM schedule book, not to eClient.
            Dim HeaderBookId As Integer = cBook.GetId(Cat_Sch_CRM.BookName)
            If HeaderBookId > 0 Then
                ScheduleEO = New CLS_ScheduleConfigInfo
                ScheduleEO.BookId = HeaderBookId
                ScheduleEO.Code = Client.m_DefaultScheduleCode
                ScheduleEO.Description = "Agenda CRM"
                ' Links the client search help created by GetOrCreateHelp; this stores 0 if
                ' eClient is not registered.
                ScheduleEO.Help1Id = GetOrCreateHelp()
                ScheduleEO.Name = "AgendaCRM"
                ScheduleEO.EsAvanzada = "1"
                ' Save's return value becomes the Id that GetOrCreateDefaultIntegrador puts into
                ' ScheduleId.
                ScheduleEO.Id = BAL.Save(ScheduleEO)
                schedule = ScheduleEO
            End If
        End If

        ' Nothing when neither the lookup nor the creation produced a schedule.
        Return schedule
    End Function

    ''' <summary>
    ''' Finds the subset stored under m_DefaultSubsetCode or creates one that uses the client book
    ''' as its source.
    ''' </summary>
    Public Function GetOrCreateDefaultSubset() As CLS_SubsetInfo
        Dim toReturn As CLS_SubsetInfo = Nothing

        Dim Subset As New InternalBooks.CLS_SubSet()

        ' The same CLS_SubSet object both searches and later saves.
        Dim SubsetEO As CLS_SubsetInfo = Subset.GetSubSetConfiguration(Client.m_DefaultSubsetCode)

        If SubsetEO IsNot Nothing Then
            toReturn = SubsetEO
        Else

            Dim cBook As New CLS_Book
            Dim ClientBookId As Integer = cBook.GetId(Client.BookName)

            ' Without a registered client book, no subset is created and Nothing is returned.
            If ClientBookId > 0 Then

                SubsetEO = New CLS_SubsetInfo()
                SubsetEO.AllowEdit = True
                SubsetEO.AllowNew = True
                SubsetEO.Code = Client.m_DefaultSubsetCode
                SubsetEO.DisplayEmailButton = True
                SubsetEO.DisplayExcelButton = True
                SubsetEO.DisplayPreviewButton = True
                SubsetEO.SourceId = ClientBookId
                SubsetEO.SourceType = CLS_SubsetInfo.eSubSetSourceType.Libro
                SubsetEO.Title = "Subconjunto Clientes"
                ' The saved id is written back because GetOrCreateDefaultIntegrador links the
                ' subset by this Id and Title.
                SubsetEO.Id = Subset.Save(SubsetEO)

                toReturn = SubsetEO

            End If
        End If

        ' Either the found subset, the newly saved one, or Nothing.
        Return toReturn

    End Function

    ''' <summary>
    ''' Looks the client up by RFC and id together; the match rule is decided in the DAL.
    ''' </summary>
    Public Function GetClient(ByVal RFC As String, ByVal ID As Integer) As CLS_ClientInfo
        Return m_ClientDAL.GetClient(RFC, ID)
    End Function

    ''' <summary>
    ''' Points the CTADtoSBGA field of the eClient template at an existing account catalog help and
    ''' makes the field visible; the help is only looked up, never created.
    ''' </summary>
    Public Shared Sub cxcCampo_CveCtaContable()

        Dim db As New CLS_Book
        Dim PeopleBook As eBook.EntityObjects.CLS_BookInfo = db.GetBook(Client.BookName)
        Dim Fields As New eBook.BusinessLayer.CLS_Template_Fields
        Dim BookCtaCtbId As Integer = 0
        Dim dao As New eBook.BusinessLayer.CLS_HELP
        ' The help is found by its description alone; this method never creates it.
        Dim eo As New eBook.EntityObjects.CLS_TabEstInfo With {
            .Description = "AyudaCatalogoCuentaContable"
        }
        Dim lista As List(Of eBook.EntityObjects.CLS_TabEstInfo) = dao.FindBy(eo)
        ' When no help carries that description, BookCtaCtbId stays 0 and the template is not
        ' touched.
        If lista IsNot Nothing AndAlso lista.Count > 0 Then
            BookCtaCtbId = lista(0).Id
        End If

        Try
            ' The book, the help lookup and the field probe are all set up before this Try, so
            ' errors from those steps do not pass through the Catch.
            If BookCtaCtbId > 0 Then
                Fields.FieldName = "CTADtoSBGA"
                Fields.SectionType = "E"
                Fields.TemplateId = PeopleBook.TemplateId
                Dim ListaFields As eBook.BusinessLayer.CLS_Template_Field_Collection
                ListaFields = eBook.BusinessLayer.CLS_Template_Fields.FindBy(Fields)
                If ListaFields IsNot Nothing AndAlso ListaFields.Count > 0 Then
                    Fields = ListaFields.Item(0)
                    ' Unlike VerifyHelpinFields, an existing HelpId is replaced, so running this
                    ' again reapplies the same help.
                    Fields.HelpId = BookCtaCtbId
                    Fields.Hide = False ' se oculta desde la pestaña de los campos
                    ' The field fetched from the collection is saved, not the probe object.
                    Fields.Save()
                End If
            End If

        Catch ex As Exception
            ' Rethrows the caught exception object unchanged.
            Throw ex
        End Try

    End Sub


    ''' <summary>
    ''' Shared passthrough to a Shared DAL method, so it does not use this class's ConnectionString.
    ''' </summary>
    Public Shared Function cxc_ObtenClientesSinCuenta() As DataTable
        Return eBOOK.DataLayer.DefaultBooks.CLS_ClientDAL.cxc_ObtenClientesSinCuenta()
    End Function
#End Region

End Class
End Namespace
