' Business logic for the "eIntegratorConfig" internal book. It describes the book's structure and
' the header field layout used to import it from Excel, passes the load, save and delete calls to
' a data-access object, and seeds the book's system and permissions. It also lists the process
' buttons bound to one integrator configuration. GetBookStructure builds its template through
' GetTemplateFieldStruct, and GetItemPerms turns the result of GetAllProcessButtons into
' permission items. The only shared state is the data-access object created in the constructor,
' which every data method uses and whose connection string the ConnectionString property reads and
' writes directly.
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.Classes

Namespace eBOOK.BusinessLayer.InternalBooks


    ''' <summary>
    ''' Business object for the book: it inherits the common internal-book behaviour and exposes the
    ''' IInternalBook members (name, description, version, fixed header, template fields) that
    ''' describe the book to its callers.
    ''' </summary>
    Public Class CLS_IntegratorConfig_BAL
        Inherits CLS_InternalBook
        Implements IInternalBook

        ''' <summary>
        ''' The single book name: it is the BookName value, the argument of the formatted header,
        ''' and the name and template description in GetBookStructure.
        ''' </summary>
        Public Const m_BookName As String = "eIntegratorConfig"

        ''' <summary>
        ''' One data-access instance per business object; the query, save, delete and button-binding
        ''' methods below all go through it, so they share its connection string.
        ''' </summary>
        Protected m_IntegratorConfigDal As CLS_IntegratorConfig_DAL

        Public Sub New()
            ' Created here so that ConnectionString and every data method can rely on a
            ' non-Nothing data-access object from the start.
            m_IntegratorConfigDal = New CLS_IntegratorConfig_DAL
        End Sub

        ''' <summary>
        ''' Holds no value of its own: reading and writing go straight to the data-access object, so
        ''' a value set here is the one that object holds for all later calls.
        ''' </summary>
        Property ConnectionString As String
            Get
                Return m_IntegratorConfigDal.ConnectionString
            End Get
            Set(value As String)
                m_IntegratorConfigDal.ConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' Formal Book name
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property BookName As String Implements IInternalBook.BookName
            Get
                Return CLS_IntegratorConfig_BAL.m_BookName
            End Get
        End Property

        ''' <summary>
        ''' Returns the same text as m_BookName but as a separate literal, so renaming the constant
        ''' does not change the description.
        ''' </summary>
        Public ReadOnly Property BookDescription As String Implements IInternalBook.BookDescription
            Get
                Return "eIntegratorConfig"
            End Get
        End Property

        Public ReadOnly Property Version As String Implements IInternalBook.Version
            Get
                Return "1.0"
            End Get
        End Property

        ''' <summary>
        ''' Returns True; every field that GetTemplateFieldStruct builds is placed in the header
        ''' section.
        ''' </summary>
        Public ReadOnly Property FixedHeaderTable As Boolean Implements IInternalBook.FixedHeaderTable
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Return Book Structure for Tables:
        ''' eIntegratorConfig
        ''' </summary>
        ''' <returns></returns>
        Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            ' Declared outside the Try so the final Return can reach it; the Catch always throws,
            ' so Return is reached only after objRet has been assigned.
            Dim objRet As CLS_BookStructure

            Try
                ' The header text comes from the SetHeader label used as a format string with the
                ' book name filled in.
                Dim header As String = String.Format(CLS_Custom_Labels.SetHeader, CLS_IntegratorConfig_BAL.m_BookName)

                Dim BookInfo As CLS_BookInfo = New CLS_BookInfo
                BookInfo.Name = CLS_IntegratorConfig_BAL.m_BookName
                BookInfo.Description = Me.BookDescription
                BookInfo.Status = CLS_BookInfo.eStatus.Active

                Dim Template As CLS_Template = New CLS_Template
                Template.Version = Me.Version
                Template.Description = CLS_IntegratorConfig_BAL.m_BookName
                ' Builds a new field collection on each call, so changes a caller makes to one
                ' structure's fields do not reach another.
                Template.Fields = Me.GetTemplateFieldStruct

                objRet = New CLS_BookStructure(AssemblyName, BookInfo, header, Template)

            Catch ex As Exception
                ' The rethrown exception carries only the formatted message, without the original
                ' exception as its inner exception; the same message is also written to the
                ' console.
                Dim msg As String = String.Format(CLS_MsgCustom_Labels.SetBookStructure, ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

            Return objRet
        End Function

        ''' <summary>
        ''' Devuelve la estructura del eBook eIntegratorConfig para el proceso de importacion del Excel
        ''' </summary>
        ''' <returns></returns>
        Public Function GetTemplateFieldStruct() As CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
            ' Fields are laid out in one column: the first sits at (5,5), and each next field
            ' takes the previous field's Coord_Y plus 21 and its TabIndex plus 4, read from the
            ' last item added. The twelfth field therefore lands at Y = 5 + 11×21 = 236, and the
            ' order of these blocks sets both position and tab order.
            Dim template_data As CLS_Template_Field_Collection = New CLS_Template_Field_Collection

            Dim Field As CLS_Template_Fields
            '=======================================================================================
            Field = New CLS_Template_Fields
            ' Configuration key: mandatory string with no Length set; this is the value that
            ' GetId, IntegratorExists and Delete search by.
            Field.Description = CLS_Custom_Labels.SetIntegratorConfKey
            Field.SectionType = CLS_Template_Fields.eSectionType.eHeader
            Field.isMandatory = True
            Field.FieldType = CLS_Template_Fields.eFieldsType.eString
            Field.FieldName = CLS_Custom_Labels.SetIntegratorConfKey
            Field.Coord_X = 5
            Field.Coord_Y = 5
            Field.Width = 112
            template_data.Add(Field)

            Field = New CLS_Template_Fields
            ' Schema name: mandatory text limited to 50 characters.
            Field.Description = CLS_Custom_Labels.SetIntegratorSchemaName
            Field.SectionType = CLS_Template_Fields.eSectionType.eHeader
            Field.FieldType = CLS_Template_Fields.eFieldsType.eText
            Field.isMandatory = True
            Field.Length = 50
            Field.TabIndex = template_data(template_data.Count - 1).TabIndex + 4
            Field.FieldName = CLS_Custom_Labels.SetIntegratorSchemaName
            Field.Coord_X = 5
            Field.Coord_Y = template_data(template_data.Count - 1).Coord_Y + 21
            Field.Width = 112
            template_data.Add(Field)

            Field = New CLS_Template_Fields
            ' View name: text up to 500 characters; unlike the two fields above, it does not set
            ' isMandatory.
            Field.Description = CLS_Custom_Labels.SetIntegratorViewName
            Field.SectionType = CLS_Template_Fields.eSectionType.eHeader
            Field.FieldType = CLS_Template_Fields.eFieldsType.eText
            Field.Length = 500
            Field.TabIndex = template_data(template_data.Count - 1).TabIndex + 4
            Field.FieldName = CLS_Custom_Labels.SetIntegratorViewName
            Field.Coord_X = 5
            Field.Coord_Y = template_data(template_data.Count - 1).Coord_Y + 21
            Field.Width = 112
            template_data.Add(Field)

            Field = New CLS_Template_Fields
            ' Boolean fields in this template carry their default as the string "True", not as a
            ' Boolean value.
            Field.Description = CLS_Custom_Labels.SetmEstatus
            Field.SectionType = CLS_Template_Fields.eSectionType.eHeader
            Field.FieldType = CLS_Template_Fields.eFieldsType.eBoolean
            Field.TabIndex = template_data(template_data.Count - 1).TabIndex + 4
            Field.FieldName = CLS_Custom_Labels.SetmEstatus
            Field.DefaultValue = "True"
            Field.Coord_X = 5
            Field.Coord_Y = template_data(template_data.Count - 1).Coord_Y + 21
            Field.Width = 112
            template_data.Add(Field)

            Field = New CLS_Template_Fields
            Field.Description = CLS_Custom_Labels.SetAlmEstatus
            Field.SectionType = CLS_Template_Fields.eSectionType.eHeader
            Field.FieldType = CLS_Template_Fields.eFieldsType.eBoolean
            Field.TabIndex = template_data(template_data.Count - 1).TabIndex + 4
            Field.FieldName = CLS_Custom_Labels.SetAlmEstatus
            Field.DefaultValue = "True"
            Field.Coord_X = 5
            Field.Coord_Y = template_data(template_data.Count - 1).Coord_Y + 21
            Field.Width = 112
            template_data.Add(Field)

            Field = New CLS_Template_Fields
            Field.Description = CLS_Custom_Labels.SetDtlEstatus
            Field.SectionType = CLS_Template_Fields.eSectionType.eHeader
            Field.FieldType = CLS_Template_Fields.eFieldsType.eBoolean
            Field.TabIndex = template_data(template_data.Count - 1).TabIndex + 4
            Field.FieldName = CLS_Custom_Labels.SetDtlEstatus
            Field.DefaultValue = "True"
            Field.Coord_X = 5
            Field.Coord_Y = template_data(template_data.Count - 1).Coord_Y + 21
            Field.Width = 112
            template_data.Add(Field)

            Field = New CLS_Template_Fields
            ' Typed as string even though the label names a connection-error setting; no default
            ' value is set.
            Field.Description = CLS_Custom_Labels.SetIdxMaxConnErr
            Field.SectionType = CLS_Template_Fields.eSectionType.eHeader
            Field.FieldType = CLS_Template_Fields.eFieldsType.eString
            Field.TabIndex = template_data(template_data.Count - 1).TabIndex + 4
            Field.FieldName = CLS_Custom_Labels.SetIdxMaxConnErr
            Field.Coord_X = 5
            Field.Coord_Y = template_data(template_data.Count - 1).Coord_Y + 21
            Field.Width = 112
            template_data.Add(Field)

            Field = New CLS_Template_Fields
            ' Log path is the only eFile field in the template.
            Field.Description = CLS_Custom_Labels.SetlogPath
            Field.SectionType = CLS_Template_Fields.eSectionType.eHeader
            Field.FieldType = CLS_Template_Fields.eFieldsType.eFile
            Field.TabIndex = template_data(template_data.Count - 1).TabIndex + 4
            Field.FieldName = CLS_Custom_Labels.SetlogPath
            Field.Coord_X = 5
            Field.Coord_Y = template_data(template_data.Count - 1).Coord_Y + 21
            Field.Width = 112
            template_data.Add(Field)

            Field = New CLS_Template_Fields
            Field.Description = CLS_Custom_Labels.SetIdxSrvConnErr
            Field.SectionType = CLS_Template_Fields.eSectionType.eHeader
            Field.FieldType = CLS_Template_Fields.eFieldsType.eString
            Field.TabIndex = template_data(template_data.Count - 1).TabIndex + 4
            Field.FieldName = CLS_Custom_Labels.SetIdxSrvConnErr
            Field.Coord_X = 5
            Field.Coord_Y = template_data(template_data.Count - 1).Coord_Y + 21
            Field.Width = 112
            template_data.Add(Field)

            Field = New CLS_Template_Fields
            Field.Description = CLS_Custom_Labels.SetIdxTimeoutConnErr
            Field.SectionType = CLS_Template_Fields.eSectionType.eHeader
            Field.FieldType = CLS_Template_Fields.eFieldsType.eString
            Field.TabIndex = template_data(template_data.Count - 1).TabIndex + 4
            Field.FieldName = CLS_Custom_Labels.SetIdxTimeoutConnErr
            Field.Coord_X = 5
            Field.Coord_Y = template_data(template_data.Count - 1).Coord_Y + 21
            Field.Width = 112
            template_data.Add(Field)

            Field = New CLS_Template_Fields
            ' The two client flags that follow are booleans with the same string default "True" as
            ' the status flags.
            Field.Description = CLS_Custom_Labels.SetClientesActivar
            Field.SectionType = CLS_Template_Fields.eSectionType.eHeader
            Field.FieldType = CLS_Template_Fields.eFieldsType.eBoolean
            Field.TabIndex = template_data(template_data.Count - 1).TabIndex + 4
            Field.FieldName = CLS_Custom_Labels.SetClientesActivar
            Field.DefaultValue = "True"
            Field.Coord_X = 5
            Field.Coord_Y = template_data(template_data.Count - 1).Coord_Y + 21
            Field.Width = 112
            template_data.Add(Field)

            Field = New CLS_Template_Fields
            Field.Description = CLS_Custom_Labels.SetClientesDesactivar
            Field.SectionType = CLS_Template_Fields.eSectionType.eHeader
            Field.FieldType = CLS_Template_Fields.eFieldsType.eBoolean
            Field.TabIndex = template_data(template_data.Count - 1).TabIndex + 4
            Field.FieldName = CLS_Custom_Labels.SetClientesDesactivar
            Field.DefaultValue = "True"
            Field.Coord_X = 5
            Field.Coord_Y = template_data(template_data.Count - 1).Coord_Y + 21
            Field.Width = 112
            template_data.Add(Field)

            ' Returns the twelve header fields in the order they were added; that order is the
            ' layout and tab order.
            Return template_data
        End Function


#Region "BASIC METHODS (SELECT, SELECT BY, INSERT, UPDATE or DELETE)"

        ''' <summary>
        ''' Obtiene la configuración de un determinado integrador idicando la conexión.
        ''' </summary>
        ''' <param name="Id">Id. del integrador a obtener la información.</param>
        ''' <returns>Entidad cargada con la información de la base de datos.</returns>
        Public Function GetIntegratorConfig(ByVal Id As Integer) As CLS_IntegratorConfig_Info
            ' Looks up by numeric Id; the overload below looks up by configuration key. Both
            ' return whatever the data-access layer returns.
            Return m_IntegratorConfigDal.GetIntegratorConfig(Id)
        End Function

        Public Function GetIntegratorConfig(ByVal ConfigurationKey As String) As CLS_IntegratorConfig_Info
            Return m_IntegratorConfigDal.GetIntegratorConfig(ConfigurationKey)
        End Function

        Public Function GetId(ByVal ConfigurationKey As String) As Integer
            Return m_IntegratorConfigDal.GetId(ConfigurationKey)
        End Function

        ''' <summary>
        ''' Obtiene el Id. del IntegratorConfig, que es la llave del negocio, para determinar si existe ya una eBook con esa instrucción.
        ''' </summary>
        ''' <param name="ConfigurationKey">Criterio de búsqueda que conforman la llave del negocio</param>
        ''' <returns></returns>
        Public Function IntegratorExists(ByVal ConfigurationKey As String) As Boolean
            ' A configuration counts as existing only when the returned Id is positive; an Id of 0
            ' or below means not found.
            Return GetId(ConfigurationKey) > 0
        End Function

        ''' <summary>
        ''' Create a simple report to show the attributes, ConfigurationKey, IntegratorSchemeName, IntegratorViewName, MESTATUS, ALMESTATUS, DLTESTATUS, 
        ''' IDXMAXCONNECTERR, LOG_PATH, IDXSRVCONNERR, IDXTIMEOUTCONNERR, CLIENTES_ACTIVAR, CLIENTES_DESACTIVAR
        ''' </summary>
        ''' <returns></returns>
        Public Function GetSimpleReport() As DataTable
            Return m_IntegratorConfigDal.GetSimpleReport()
        End Function

        ''' <summary>
        ''' Guarda la información de la entidad en la Base de datos.
        ''' </summary>
        ''' <param name="EntityObject">Entidad a guardar o actualizar.</param>
        ''' <returns>Si todo sale bien, devuelve el Id. de la entidad. O lanza una Excepcion en caso de error.</returns>
        Public Function Save(ByVal EntityObject As CLS_IntegratorConfig_Info) As Integer
            ' Id 0 means a new record and goes to Insert, whose return value is passed back
            ' unchanged. Any other Id, negative ones included, goes to Update. For example, with
            ' Id 7 the result is 7 if Update reports at least one row and 0 if it reports none.
            Try
                If EntityObject IsNot Nothing Then
                    With EntityObject
                        If .Id = 0 Then
                            Return m_IntegratorConfigDal.Insert(EntityObject)
                        Else
                            Return If(m_IntegratorConfigDal.Update(EntityObject) > 0, .Id, 0)
                        End If
                    End With
                Else
                    ' Thrown inside the Try, so this too is caught below and its text gets the
                    ' "could not save" prefix.
                    Throw New Exception("Variables incorrectas.")
                End If

            Catch ex As Exception
                ' Every failure, including a Nothing entity, reaches the caller as a new exception
                ' whose message starts with the save-failure text followed by the original
                ' message.
                Throw New Exception(String.Format("No pudo guardarse la configuración del integrador. {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Elimina la información de la Base de datos.
        ''' </summary>
        ''' <param name="ConfigurationKey">Criterio de búsqueda.</param>
        ''' <returns>True o False.</returns>
        Public Function Delete(ByVal ConfigurationKey As String) As Boolean
            ' True only when the data-access layer reports more than zero rows affected for the
            ' key.
            Return m_IntegratorConfigDal.Delete(ConfigurationKey) > 0
        End Function

#End Region

        ''' <summary>
        ''' Method used to verify if data of data permissions should ve created.
        ''' This method will be called by the service used to intialize data.
        ''' </summary>
        Public Function VerifyIntegratorPermits() As Boolean
            ' Intended to run while data is being initialised: it finds the system by the code
            ' defined on CLS_IntegratorConfig_Info, creates it if missing, then requests five
            ' system permissions for it.
            Try
                Dim system_abcp As New CLS_System

                ' 1. SISTEMA
                Dim system_data As CLS_SystemInfo = system_abcp.GetEntityObject(CLS_IntegratorConfig_Info.m_SystemCode)
                ' A Nothing result or an Id of 0 or below is both treated as a missing system.
                If system_data Is Nothing OrElse system_data.Id <= 0 Then
                    system_data = New CLS_SystemInfo
                    system_data.Code = CLS_IntegratorConfig_Info.m_SystemCode
                    system_data.Description = CLS_IntegratorConfig_Info.m_SystemCode
                    ' If Save returns 0 or less, the permission step is skipped and the method
                    ' returns False.
                    system_data.Id = system_abcp.Save(system_data)
                End If

                If system_data.Id > 0 Then
                    Dim permission_abcp As New CLS_Permission
                    With system_data

                        ' 2. PERMISOS DE SISTEMA
                        permission_abcp.CreateSystemPermission(.Id, CLS_IntegratorConfig_Info.Permissions.ePermissions.Administrar, Funciones.GetEnumDescription(CLS_IntegratorConfig_Info.Permissions.ePermissions.Administrar).ToUpper(), True)
                        permission_abcp.CreateSystemPermission(.Id, CLS_IntegratorConfig_Info.Permissions.ePermissions.Insertar, Funciones.GetEnumDescription(CLS_IntegratorConfig_Info.Permissions.ePermissions.Insertar).ToUpper(), True)
                        permission_abcp.CreateSystemPermission(.Id, CLS_IntegratorConfig_Info.Permissions.ePermissions.Actualizar, Funciones.GetEnumDescription(CLS_IntegratorConfig_Info.Permissions.ePermissions.Actualizar).ToUpper(), True)
                        permission_abcp.CreateSystemPermission(.Id, CLS_IntegratorConfig_Info.Permissions.ePermissions.Eliminar, Funciones.GetEnumDescription(CLS_IntegratorConfig_Info.Permissions.ePermissions.Eliminar).ToUpper(), False)
                        permission_abcp.CreateSystemPermission(.Id, CLS_IntegratorConfig_Info.Permissions.ePermissions.Reportes, Funciones.GetEnumDescription(CLS_IntegratorConfig_Info.Permissions.ePermissions.Reportes).ToUpper(), True)

                    End With
                End If
                ' Reports success only when the system has a positive Id, whether it was found or
                ' just created.
                Return system_data.Id > 0
            Catch ex As Exception
                Dim msg As String = String.Format(CLS_MsgCustom_Labels.SetSavePermits, ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        Public Function SaveBindingProcessButtons(ByVal EntityObject As CLS_IntegratorConfig_Info) As Integer
            ' Passes the entity straight to the data-access layer and returns its result
            ' unchanged.
            Return m_IntegratorConfigDal.SaveBindingProcessButtons(EntityObject)
        End Function

        ''' <summary>
        ''' Returns an empty list, never Nothing, when IntegradorId is 0 or below; no query runs in
        ''' that case.
        ''' </summary>
        Public Function GetAllProcessButtons(IntegradorId As Integer) As List(Of CLS_ButtonInfo)
            Try
                Dim AllButtons As New List(Of CLS_ButtonInfo)
                If IntegradorId > 0 Then
                    Dim Criteria As New CLS_ButtonInfo
                    With Criteria
                        .ProgramName = CLS_ButtonInfo.eProgramName.eIntegratorConfig.ToString()
                        .IdConfiguracion = IntegradorId
                    End With
                    Dim bPcButons As New InternalBooks.CLS_Button
                    ' This first query runs before ProgramSectionName is set, so it filters only
                    ' on program name and configuration id; its tax-grouping buttons are left out
                    ' below, as the second query brings them.
                    Dim Agrupaciones As List(Of CLS_ButtonInfo) = bPcButons.FindBy(Criteria)
                    ' Mutates the same criteria object after the first query, so the second query
                    ' also filters on the tax-grouping section.
                    Criteria.ProgramSectionName = CLS_ButtonInfo.eSectionProgramName.eImpuestos_Agrupaciones.ToString()
                    Dim Agrupaciones_Impuestos As List(Of CLS_ButtonInfo) = bPcButons.FindBy(Criteria)
                    If Agrupaciones IsNot Nothing AndAlso Agrupaciones.Count > 0 Then
                        ' The lambda reads Criteria.ProgramSectionName, which by now holds the
                        ' tax-grouping value set just above; a button therefore never appears
                        ' twice across the two lists.
                        AllButtons.AddRange(Agrupaciones.Where(Function(b) b.ProgramSectionName <> Criteria.ProgramSectionName))
                    End If
                    If Agrupaciones_Impuestos IsNot Nothing AndAlso Agrupaciones_Impuestos.Count > 0 Then
                        ' Tax-grouping buttons are appended after the others, so they always come
                        ' last in the result.
                        AllButtons.AddRange(Agrupaciones_Impuestos)
                    End If
                End If
                Return AllButtons
            Catch ex As Exception
                ' Any failure, in either query or while merging, is rethrown as a new exception
                ' that prefixes the original message.
                Throw New Exception(String.Format("No pudo obtenerse la lista de eventos de la configuración del integrador. {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Converts the integrator's process buttons into permission items that
        ''' GetAllProcessButtons alone does not provide.
        ''' </summary>
        Public Function GetItemPerms(IntegratorId As Integer) As CLS_ITEM_PERMITS
            Try
                Dim AllButtons As New CLS_ITEM_PERMITS
                ' Items is set before any lookup, so on success the result always has a
                ' non-Nothing list, which is empty when there are no buttons or the Id is not
                ' positive.
                AllButtons.Items = New List(Of CLS_ITEM_PERMITS.CLS_ITEM_INFO)
                Dim AllProc As List(Of CLS_ButtonInfo) = GetAllProcessButtons(IntegratorId)
                If AllProc IsNot Nothing AndAlso AllProc.Count > 0 Then
                    For Each item As CLS_ButtonInfo In AllProc
                        ' Buttons whose Code is Nothing, empty or whitespace are left out.
                        If Not String.IsNullOrWhiteSpace(item.Code) Then
                            Dim DetailsB As New CLS_ITEM_PERMITS.CLS_ITEM_INFO
                            DetailsB.PageName = CLS_ButtonInfo.eProgramName.eIntegratorConfig.ToString()
                            DetailsB.Type = CLS_ButtonInfo.eCommandType.CommandButton.ToString()
                            ' Code is trimmed; Prompt on the next line is trimmed without a
                            ' Nothing check, so a Nothing Prompt raises an exception that the
                            ' Catch below rewraps.
                            DetailsB.Code = item.Code.Trim
                            DetailsB.Description = item.Prompt.Trim
                            ' Marks tax-grouping buttons in their description, so two buttons with
                            ' the same prompt from different sections can still be told apart.
                            If item.ProgramSectionName = CLS_ButtonInfo.eSectionProgramName.eImpuestos_Agrupaciones.ToString() Then
                                DetailsB.Description &= " EN EL TAB AGRUPACIONES DE IMPUESTOS"
                            End If
                            AllButtons.Items.Add(DetailsB)
                        End If
                    Next
                End If
                Return AllButtons
            Catch ex As Exception
                ' Errors from GetAllProcessButtons arrive here already wrapped, so their message
                ' carries both prefixes.
                Throw New Exception(String.Format("No pudo obtenerse la lista de permisos de la configuración del integrador. {0}", ex.Message))
            End Try
        End Function

    End Class

End Namespace
