' Business-layer access to task-set ("subset") records and their processes, plus a fixed form
' layout for the book. CLS_SubSet sends almost every call straight to one data-layer object held
' in m_SubsetDAL, so each instance keeps its own connection setting and data access. Save is the
' only method with logic of its own. It validates through ConfigurationIsValid, which throws on
' bad input, then either clears the stored processes, inserts, or updates.
' GetSourceId_BySourceTypeSourceName turns a source name into the numeric SourceId that validation
' requires. CLS_TaskList only exposes a fixed book name.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace eBook.BusinessLayer.InternalBooks

    ''' <summary>
    ''' Conjunto de tareas
    ''' </summary>
    Public Class CLS_SubSet
        Inherits BusinessLayer.CLS_InternalBook
        Implements IInternalBook

        ''' <summary>
        ''' Fixed identifier returned to IInternalBook callers. Changing it changes the name this
        ''' book is known by to any code that looks books up through the interface.
        ''' </summary>
        Public ReadOnly Property BookName As String Implements IInternalBook.BookName
            Get
                Return "eBOOK1_Subset"
            End Get
        End Property
        Public ReadOnly Property BookDescription As String Implements IInternalBook.BookDescription
            Get
                Return "Conjuntos de Tareas"
            End Get
        End Property
        ''' <summary>
        ''' This property has no backing field of its own. The value is read from and written to
        ''' m_SubsetDAL, so setting it changes the connection used by every later data call on this
        ''' same instance.
        ''' </summary>
        Public Property ConnectionString As String
            Get
                Return Me.m_SubsetDAL.ConnectionString
            End Get
            Set(value As String)
                Me.m_SubsetDAL.ConnectionString = value
            End Set
        End Property
        ''' <summary>
        ''' Looks up a set by numeric Id and returns the data layer's object unchanged. What comes
        ''' back for an unknown Id is decided there. The overload below does the same lookup by
        ''' Code.
        ''' </summary>
        Public Function GetSubSetConfiguration(ByVal Id As Integer) As CLS_SubsetInfo
            Return Me.m_SubsetDAL.GetSubSetConfiguration(Id)
        End Function
        ''' <summary>
        ''' Returns the data layer's process list for one set, keyed by the set's Id.
        ''' </summary>
        Public Function GetSubsetProcessList(ByVal SubsetId As Integer) As List(Of CLS_SubsetProcessInfo)
            Return m_SubsetDAL.GetSubsetProcessList(SubsetId)
        End Function
        Public Function GetSubSetConfiguration(ByVal Code As String) As CLS_SubsetInfo
            Return Me.m_SubsetDAL.GetSubSetConfiguration(Code)
        End Function
        ''' <summary>
        ''' Returns the new Id produced by Insert when Id is 0, or the caller's own Id after Update.
        ''' A failed validation reaches the caller as the exception thrown by ConfigurationIsValid,
        ''' not as a return value. Example: Id 0 with an empty Processes list first calls
        ''' DeleteProcess(0) and then Insert.
        ''' </summary>
        Public Function Save(ByVal SubSetInfo As CLS_SubsetInfo) As Integer
            ' Only an empty, non-null Processes list triggers the process delete; a list left as
            ' Nothing leaves stored processes untouched. The delete is issued only after
            ' ConfigurationIsValid has passed, so an invalid set leaves stored processes in place.
            If Not SubSetInfo.Processes Is Nothing AndAlso SubSetInfo.Processes.Count < 1 AndAlso ConfigurationIsValid(SubSetInfo) Then
                ' Calls the data layer directly with the set's own Id, without going through the
                ' private DeleteProcess wrapper further down.
                Me.m_SubsetDAL.DeleteProcess(SubSetInfo.Id)
            End If


            ' Validation runs a second time here when the process-delete branch above already ran.
            ' It has no side effects, so repeating it only repeats the same checks.
            If ConfigurationIsValid(SubSetInfo) Then
                ' Id 0 is what marks a new record. Any other value, negative ones included, goes
                ' to Update.
                If SubSetInfo.Id = 0 Then
                    Return Me.m_SubsetDAL.Insert(SubSetInfo)
                Else
                    ' Update's result is not inspected, so the Id returned below does not show
                    ' whether a row was actually changed.
                    Me.m_SubsetDAL.Update(SubSetInfo)
                    Return SubSetInfo.Id
                End If
            End If
            Return 0
        End Function
        ''' <summary>
        ''' Forwards to the data layer and returns its integer result unchanged.
        ''' </summary>
        Public Function Delete(ByVal ConfigurationID As Integer) As Integer
            Return Me.m_SubsetDAL.Delete(ConfigurationID)
        End Function

        ''' <summary>
        ''' valida si la configuracion de un SubSet es valida
        ''' </summary>
        Public Function ConfigurationIsValid(ByVal SubsetInfo As CLS_SubsetInfo) As Boolean
            If SubsetInfo Is Nothing Then
                Throw New Exception("No se Puede Validar un objeto NORMA NULO")
            End If
            If String.IsNullOrEmpty(SubsetInfo.Code) Then
                Throw New Exception("No puede estar sin el codigo de Subset")
            End If
            ' SourceId must be positive. GetSourceId_BySourceTypeSourceName gives 0 for the None
            ' source type, so a set built from that result fails here.
            If SubsetInfo.SourceId <= 0 Then
                Throw New Exception("Debe seleccionar una fuente")
            End If
            If String.IsNullOrEmpty(SubsetInfo.Title) Then
                Throw New Exception("Debe Digitar titulo del SubSet")
            End If

            Return True
        End Function

        ''' <summary>
        ''' The whole info object is passed as the search criteria. Which of its properties are used
        ''' is decided by the data layer.
        ''' </summary>
        Public Function FindBy(ByVal SubSet As CLS_SubsetInfo) As List(Of CLS_SubsetInfo)
            Return Me.m_SubsetDAL.FindBy(SubSet)
        End Function

        ''' <summary>
        ''' Returns the data layer's help table as it comes back.
        ''' </summary>
        Public Function GetSimpleHelpTable() As DataTable
            Return Me.m_SubsetDAL.GetSimpleHelpTable
        End Function

        ''' <summary>
        ''' Maps display labels to the column names used for filtering. Hashtable does not keep
        ''' insertion order, so callers cannot rely on these three entries coming back in the order
        ''' written.
        ''' </summary>
        Public Function GetParameterOptions() As System.Collections.Hashtable
            Try
                Return New Hashtable From {
                    {"Nombre", "SubSet_Name"},
                    {"Fuente", "SubSet_FuentId"},
                    {"Estado", "state"}
                }
            Catch ex As Exception
                ' The rethrown Exception carries only this prefixed message text. The original
                ' exception's type and its stack trace are not passed on with it.
                Dim msg = String.Format("Error en GetParameterOptions:::{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Fixed version string that this book reports through IInternalBook.
        ''' </summary>
        Public ReadOnly Property Version As String Implements IInternalBook.Version
            Get
                Return "2.20.09.10.12"
            End Get
        End Property

#Region "PROCESOS"

        ''' <summary>
        ''' Private wrapper whose argument is named as a process Id. Save does not use it and calls
        ''' the data layer's DeleteProcess directly.
        ''' </summary>
        Private Function DeleteProcess(ByVal ProcessId As Integer) As Integer
            Return m_SubsetDAL.DeleteProcess(ProcessId)
        End Function

#End Region


        ''' <summary>
        ''' Created by the field initializer, so every CLS_SubSet instance gets its own data-layer
        ''' object. ConnectionString and every data call go through this one object.
        ''' </summary>
        Private m_SubsetDAL As DataLayer.CLS_Subset = New DataLayer.CLS_Subset

        ''' <summary>
        ''' Retorna el Id de la fuente de informacion de un configuracion
        ''' </summary>
        ''' <param name="SourceType"></param>
        ''' <param name="SourceName"></param>
        Public Function GetSourceId_BySourceTypeSourceName(ByVal SourceType As CLS_SubsetInfo.eSubSetSourceType, ByVal SourceName As String) As Integer
            Dim SubSetSourceID As Integer = 0
            Select Case SourceType
                Case CLS_SubsetInfo.eSubSetSourceType.None
                    SubSetSourceID = 0
                Case CLS_SubsetInfo.eSubSetSourceType.Book
                    Dim objBook = New BusinessLayer.CLS_Book
                    SubSetSourceID = objBook.GetId(SourceName)
                Case CLS_SubsetInfo.eSubSetSourceType.Report
                    Dim objReport = New BusinessLayer.CLS_ReportBAL
                    SubSetSourceID = objReport.GetId(SourceName)
                Case CLS_SubsetInfo.eSubSetSourceType.view
                    Dim objView = New BusinessLayer.CLS_View
                    SubSetSourceID = objView.GetId(SourceName)
            End Select
            Return SubSetSourceID
        End Function

        ''' <summary>
        ''' Forwards to the data layer and returns its table unchanged.
        ''' </summary>
        Public Function GetSimpleHelpTableActualizarProyectobyBiblioteca() As DataTable
            Return Me.m_SubsetDAL.GetSimpleHelpTableActualizarProyectobyBiblioteca
        End Function

        ''' <summary>
        ''' Public Const. Its value is compiled into any assembly that reads it, so code outside
        ''' this assembly keeps the old value until it is rebuilt. FixedHeaderTable below returns
        ''' this constant.
        ''' </summary>
        Public Const m_FixedTableName As Boolean = True

        Public ReadOnly Property FixedHeaderTable As Boolean Implements IInternalBook.FixedHeaderTable
            Get
                Return m_FixedTableName
            End Get
        End Property

        ''' <summary>
        ''' Retorna las tablas del encabezado y el detalle de un libro
        ''' </summary>
        Public Function GetTemplateFieldStruct() As CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
            ' Header fields (SectionType "E") sit in one column at X = 5. Their Y steps by 20 from
            ' 5 to 425, leaving 305 free, and their TabIndex steps by 5 from 0 to 100. Detail
            ' fields (SectionType "D") all use X = 0 and Y = 0, with TabIndex 0, 4, 8, 12 and 16.
            ' Inserting or moving a header field means shifting the Y and TabIndex of every field
            ' after it.
            Dim Collection As CLS_Template_Field_Collection
            Try
                Collection = New CLS_Template_Field_Collection
                Dim TmplFieldInfo As CLS_Template_Fields
                TmplFieldInfo = New CLS_Template_Fields
                ' The first twelve header fields, Codigo through Cod_Unidad, are all mandatory and
                ' read-only.
                TmplFieldInfo.Coord_X = 5
                TmplFieldInfo.Coord_Y = 5
                TmplFieldInfo.Description = "Codigo"
                TmplFieldInfo.FieldName = "SubSet_Code"
                TmplFieldInfo.FieldType = "AlfaNumerico"
                TmplFieldInfo.isMandatory = True
                TmplFieldInfo.Length = 50
                ' Fields whose Letter is String.Empty have no letter assigned. The others carry
                ' codes such as "D" or "BI", used as given here.
                TmplFieldInfo.Letter = String.Empty
                TmplFieldInfo.Read_Only = True
                TmplFieldInfo.SectionType = "E"c
                TmplFieldInfo.TabIndex = 0
                Collection.Add(TmplFieldInfo)

                TmplFieldInfo = New CLS_Template_Fields
                TmplFieldInfo.Coord_X = 5
                TmplFieldInfo.Coord_Y = 25
                TmplFieldInfo.Description = "Titulo"
                TmplFieldInfo.FieldName = "SubSet_Title"
                ' Titulo is the only one of the first twelve header fields typed Memo; the rest
                ' are AlfaNumerico.
                TmplFieldInfo.FieldType = "Memo"
                TmplFieldInfo.isMandatory = True
                TmplFieldInfo.Length = 50
                TmplFieldInfo.Letter = String.Empty
                TmplFieldInfo.Read_Only = True
                TmplFieldInfo.SectionType = "E"c
                TmplFieldInfo.TabIndex = 5
                Collection.Add(TmplFieldInfo)

                TmplFieldInfo = New CLS_Template_Fields
                TmplFieldInfo.Coord_X = 5
                TmplFieldInfo.Coord_Y = 45
                TmplFieldInfo.Description = "Fuente"
                TmplFieldInfo.FieldName = "SubSet_Source"
                TmplFieldInfo.FieldType = "AlfaNumerico"
                TmplFieldInfo.isMandatory = True
                TmplFieldInfo.Length = 50
                TmplFieldInfo.Letter = "D"
                TmplFieldInfo.Read_Only = True
                TmplFieldInfo.SectionType = "E"c
                TmplFieldInfo.TabIndex = 10
                Collection.Add(TmplFieldInfo)


                TmplFieldInfo = New CLS_Template_Fields
                TmplFieldInfo.Coord_X = 5
                TmplFieldInfo.Coord_Y = 65
                TmplFieldInfo.Description = "Agr_Norma"
                TmplFieldInfo.FieldName = "SubSet_Norma"
                TmplFieldInfo.FieldType = "AlfaNumerico"
                TmplFieldInfo.isMandatory = True
                TmplFieldInfo.Length = 50
                TmplFieldInfo.Letter = "G"
                TmplFieldInfo.Read_Only = True
                TmplFieldInfo.SectionType = "E"c
                TmplFieldInfo.TabIndex = 15
                Collection.Add(TmplFieldInfo)


                TmplFieldInfo = New CLS_Template_Fields
                TmplFieldInfo.Coord_X = 5
                TmplFieldInfo.Coord_Y = 85
                TmplFieldInfo.Description = "Motivo"
                TmplFieldInfo.FieldName = "SubSet_Motivo"
                TmplFieldInfo.FieldType = "AlfaNumerico"
                TmplFieldInfo.isMandatory = True
                TmplFieldInfo.Length = 50
                TmplFieldInfo.Letter = "J"
                TmplFieldInfo.Read_Only = True
                TmplFieldInfo.SectionType = "E"c
                TmplFieldInfo.TabIndex = 20
                Collection.Add(TmplFieldInfo)


                TmplFieldInfo = New CLS_Template_Fields
                TmplFieldInfo.Coord_X = 5
                TmplFieldInfo.Coord_Y = 105
                TmplFieldInfo.Description = "Metodo"
                TmplFieldInfo.FieldName = "SubSet_Metodo"
                TmplFieldInfo.FieldType = "AlfaNumerico"
                TmplFieldInfo.isMandatory = True
                TmplFieldInfo.Length = 50
                TmplFieldInfo.Letter = "L"
                TmplFieldInfo.Read_Only = True
                TmplFieldInfo.SectionType = "E"c
                TmplFieldInfo.TabIndex = 25
                Collection.Add(TmplFieldInfo)


                TmplFieldInfo = New CLS_Template_Fields
                TmplFieldInfo.Coord_X = 5
                TmplFieldInfo.Coord_Y = 125
                TmplFieldInfo.Description = "Fecha_Inicio"
                TmplFieldInfo.FieldName = "SubSet_FechaInicial"
                TmplFieldInfo.FieldType = "AlfaNumerico"
                TmplFieldInfo.isMandatory = True
                TmplFieldInfo.Length = 50
                TmplFieldInfo.Letter = "P"
                TmplFieldInfo.Read_Only = True
                TmplFieldInfo.SectionType = "E"c
                TmplFieldInfo.TabIndex = 30
                Collection.Add(TmplFieldInfo)


                TmplFieldInfo = New CLS_Template_Fields
                TmplFieldInfo.Coord_X = 5
                TmplFieldInfo.Coord_Y = 145
                TmplFieldInfo.Description = "Fecha_Final"
                TmplFieldInfo.FieldName = "SubSet_FechaFinal"
                TmplFieldInfo.FieldType = "AlfaNumerico"
                TmplFieldInfo.isMandatory = True
                TmplFieldInfo.Length = 50
                TmplFieldInfo.Letter = "R"
                TmplFieldInfo.Read_Only = True
                TmplFieldInfo.SectionType = "E"c
                TmplFieldInfo.TabIndex = 35
                Collection.Add(TmplFieldInfo)

                TmplFieldInfo = New CLS_Template_Fields
                TmplFieldInfo.Coord_X = 5
                TmplFieldInfo.Coord_Y = 165
                TmplFieldInfo.Description = "Tipo_Vigencia"
                TmplFieldInfo.FieldName = "SubSet_TipoVigencia"
                TmplFieldInfo.FieldType = "AlfaNumerico"
                TmplFieldInfo.isMandatory = True
                TmplFieldInfo.Length = 50
                TmplFieldInfo.Letter = "U"
                TmplFieldInfo.Read_Only = True
                TmplFieldInfo.SectionType = "E"c
                TmplFieldInfo.TabIndex = 40
                Collection.Add(TmplFieldInfo)


                TmplFieldInfo = New CLS_Template_Fields
                TmplFieldInfo.Coord_X = 5
                TmplFieldInfo.Coord_Y = 185
                TmplFieldInfo.Description = "Cod_Cliente"
                TmplFieldInfo.FieldName = "SubSet_CodigoCliente"
                TmplFieldInfo.FieldType = "AlfaNumerico"
                TmplFieldInfo.isMandatory = True
                TmplFieldInfo.Length = 50
                TmplFieldInfo.Letter = "S"
                TmplFieldInfo.Read_Only = True
                TmplFieldInfo.SectionType = "E"c
                TmplFieldInfo.TabIndex = 45
                Collection.Add(TmplFieldInfo)


                TmplFieldInfo = New CLS_Template_Fields
                TmplFieldInfo.Coord_X = 5
                TmplFieldInfo.Coord_Y = 205
                TmplFieldInfo.Description = "Cod_Proyecto"
                TmplFieldInfo.FieldName = "SubSet_CodigoProyecto"
                TmplFieldInfo.FieldType = "AlfaNumerico"
                TmplFieldInfo.isMandatory = True
                TmplFieldInfo.Length = 50
                TmplFieldInfo.Letter = "BI"
                TmplFieldInfo.Read_Only = True
                TmplFieldInfo.SectionType = "E"c
                TmplFieldInfo.TabIndex = 50
                Collection.Add(TmplFieldInfo)


                TmplFieldInfo = New CLS_Template_Fields
                TmplFieldInfo.Coord_X = 5
                TmplFieldInfo.Coord_Y = 225
                TmplFieldInfo.Description = "Cod_Unidad"
                TmplFieldInfo.FieldName = "SubSet_CodigoUnidad"
                TmplFieldInfo.FieldType = "AlfaNumerico"
                TmplFieldInfo.isMandatory = True
                TmplFieldInfo.Length = 50
                TmplFieldInfo.Letter = "BJ"
                TmplFieldInfo.Read_Only = True
                TmplFieldInfo.SectionType = "E"c
                TmplFieldInfo.TabIndex = 55
                Collection.Add(TmplFieldInfo)


                TmplFieldInfo = New CLS_Template_Fields
                TmplFieldInfo.Coord_X = 5
                TmplFieldInfo.Coord_Y = 245
                TmplFieldInfo.Description = "Estado"
                TmplFieldInfo.FieldName = "SubSet_State"
                TmplFieldInfo.FieldType = "AlfaNumerico"
                ' Estado, Responsable and cod_Notigrama are the only header fields explicitly set
                ' as optional and editable.
                TmplFieldInfo.isMandatory = False
                TmplFieldInfo.Length = 50
                TmplFieldInfo.Letter = "GE"
                TmplFieldInfo.Read_Only = False
                TmplFieldInfo.SectionType = "E"c
                TmplFieldInfo.TabIndex = 60
                Collection.Add(TmplFieldInfo)

                TmplFieldInfo = New CLS_Template_Fields
                TmplFieldInfo.Coord_X = 5
                TmplFieldInfo.Coord_Y = 265
                TmplFieldInfo.Description = "Responsable"
                TmplFieldInfo.FieldName = "SubSet_Responsable"
                TmplFieldInfo.FieldType = "AlfaNumerico"
                TmplFieldInfo.isMandatory = False
                TmplFieldInfo.Length = 50
                TmplFieldInfo.Letter = "GO"
                TmplFieldInfo.Read_Only = False
                TmplFieldInfo.SectionType = "E"c
                TmplFieldInfo.TabIndex = 65
                Collection.Add(TmplFieldInfo)


                TmplFieldInfo = New CLS_Template_Fields
                TmplFieldInfo.Coord_X = 5
                TmplFieldInfo.Coord_Y = 285
                TmplFieldInfo.Description = "cod_Notigrama"
                TmplFieldInfo.FieldName = "SubSet_Notigrama"
                TmplFieldInfo.FieldType = "AlfaNumerico"
                TmplFieldInfo.isMandatory = False
                TmplFieldInfo.Length = 50
                TmplFieldInfo.Letter = "CG"
                TmplFieldInfo.Read_Only = False
                TmplFieldInfo.SectionType = "E"c
                TmplFieldInfo.TabIndex = 70
                Collection.Add(TmplFieldInfo)


                ' From this field on, isMandatory is not assigned, so these fields keep whatever
                ' default CLS_Template_Fields gives. Read_Only is assigned, as True, only on this
                ' field.
                TmplFieldInfo = New CLS_Template_Fields
                TmplFieldInfo.Coord_X = 5
                TmplFieldInfo.Coord_Y = 325
                TmplFieldInfo.Description = "usuario_creador"
                TmplFieldInfo.FieldName = "SubSet_usuario_creador"
                TmplFieldInfo.FieldType = "AlfaNumerico"
                TmplFieldInfo.Length = 50
                TmplFieldInfo.Letter = String.Empty
                TmplFieldInfo.Read_Only = True
                TmplFieldInfo.SectionType = "E"c
                TmplFieldInfo.TabIndex = 75
                Collection.Add(TmplFieldInfo)


                TmplFieldInfo = New CLS_Template_Fields
                TmplFieldInfo.Coord_X = 5
                TmplFieldInfo.Coord_Y = 345
                TmplFieldInfo.Description = "fecha_creacion"
                TmplFieldInfo.FieldName = "SubSet_fecha_creacion"
                TmplFieldInfo.FieldType = "AlfaNumerico"
                TmplFieldInfo.Length = 50
                TmplFieldInfo.Letter = String.Empty
                TmplFieldInfo.SectionType = "E"c
                TmplFieldInfo.TabIndex = 80
                Collection.Add(TmplFieldInfo)


                TmplFieldInfo = New CLS_Template_Fields
                TmplFieldInfo.Coord_X = 5
                TmplFieldInfo.Coord_Y = 365
                TmplFieldInfo.Description = "hora_creacion"
                TmplFieldInfo.FieldName = "SubSet_hora_creacion"
                TmplFieldInfo.FieldType = "AlfaNumerico"
                TmplFieldInfo.Length = 50
                TmplFieldInfo.Letter = String.Empty
                TmplFieldInfo.SectionType = "E"c
                TmplFieldInfo.TabIndex = 85
                Collection.Add(TmplFieldInfo)

                TmplFieldInfo = New CLS_Template_Fields
                TmplFieldInfo.Coord_X = 5
                TmplFieldInfo.Coord_Y = 385
                TmplFieldInfo.Description = "usuario_modifico"
                TmplFieldInfo.FieldName = "SubSet_usuario_modifica"
                ' usuario_modifico and fecha_modificacion are the only header fields typed Memo
                ' with Length 100. The fields around them use AlfaNumerico with Length 50.
                TmplFieldInfo.FieldType = "Memo"
                TmplFieldInfo.Length = 100
                TmplFieldInfo.Letter = String.Empty
                TmplFieldInfo.SectionType = "E"c
                TmplFieldInfo.TabIndex = 90
                Collection.Add(TmplFieldInfo)

                TmplFieldInfo = New CLS_Template_Fields
                TmplFieldInfo.Coord_X = 5
                TmplFieldInfo.Coord_Y = 405
                TmplFieldInfo.Description = "fecha_modificacion"
                TmplFieldInfo.FieldName = "SubSet_fecha_modificacion"
                TmplFieldInfo.FieldType = "Memo"
                TmplFieldInfo.Length = 100
                TmplFieldInfo.Letter = String.Empty
                TmplFieldInfo.SectionType = "E"c
                TmplFieldInfo.TabIndex = 95
                Collection.Add(TmplFieldInfo)


                TmplFieldInfo = New CLS_Template_Fields
                TmplFieldInfo.Coord_X = 5
                TmplFieldInfo.Coord_Y = 425
                TmplFieldInfo.Description = "hora_modificacion"
                TmplFieldInfo.FieldName = "SubSet_hora_modificacion"
                TmplFieldInfo.FieldType = "AlfaNumerico"
                TmplFieldInfo.Length = 50
                TmplFieldInfo.Letter = String.Empty
                TmplFieldInfo.SectionType = "E"c
                TmplFieldInfo.TabIndex = 100
                Collection.Add(TmplFieldInfo)


                TmplFieldInfo = New CLS_Template_Fields
                TmplFieldInfo.Coord_X = 5
                ' This field steps outside the pattern described above. Its Y of 450 is 25 past
                ' the previous 425, not 20, and its TabIndex of 300 puts it well after the others
                ' in tab order. It is the only field given a DefaultValue, the string "1".
                TmplFieldInfo.Coord_Y = 450
                TmplFieldInfo.Description = "Numero_iteraciones"
                TmplFieldInfo.FieldName = "SubSet_num_iteraciones"
                TmplFieldInfo.FieldType = "AlfaNumerico"
                TmplFieldInfo.Length = 50
                TmplFieldInfo.Letter = String.Empty
                TmplFieldInfo.SectionType = "E"c
                TmplFieldInfo.TabIndex = 300
                TmplFieldInfo.DefaultValue = CStr(1)
                Collection.Add(TmplFieldInfo)


                ' Detail fields start here. Among them, Width is set only on Itm_Instruccion (400)
                ' and Itm_Observacion (200).
                TmplFieldInfo = New CLS_Template_Fields
                TmplFieldInfo.Coord_X = 0
                TmplFieldInfo.Coord_Y = 0
                TmplFieldInfo.Description = "Grp_InformacionDetalle"
                TmplFieldInfo.FieldName = "SubSet_Grp_InformacionDetalle"
                TmplFieldInfo.FieldType = "Memo"
                TmplFieldInfo.isMandatory = True
                TmplFieldInfo.Length = 50
                TmplFieldInfo.Letter = String.Empty
                TmplFieldInfo.Read_Only = False
                TmplFieldInfo.SectionType = "D"c
                TmplFieldInfo.TabIndex = 0
                Collection.Add(TmplFieldInfo)


                TmplFieldInfo = New CLS_Template_Fields
                TmplFieldInfo.Coord_X = 0
                TmplFieldInfo.Coord_Y = 0
                TmplFieldInfo.Description = "Itm_Instruccion"
                TmplFieldInfo.FieldName = "SubSet_Itm_Instruccion"
                TmplFieldInfo.FieldType = "Memo"
                TmplFieldInfo.isMandatory = True
                TmplFieldInfo.Length = 150
                TmplFieldInfo.Letter = String.Empty
                TmplFieldInfo.Read_Only = False
                TmplFieldInfo.SectionType = "D"c
                TmplFieldInfo.TabIndex = 4
                TmplFieldInfo.Width = 400
                Collection.Add(TmplFieldInfo)


                TmplFieldInfo = New CLS_Template_Fields
                TmplFieldInfo.Coord_X = 0
                TmplFieldInfo.Coord_Y = 0
                TmplFieldInfo.Description = "Itm_Observacion"
                TmplFieldInfo.FieldName = "SubSet_Itm_Observacion"
                TmplFieldInfo.FieldType = "Memo"
                TmplFieldInfo.isMandatory = False
                TmplFieldInfo.Length = 150
                TmplFieldInfo.Letter = String.Empty
                TmplFieldInfo.Read_Only = False
                TmplFieldInfo.SectionType = "D"c
                TmplFieldInfo.TabIndex = 8
                TmplFieldInfo.Width = 200
                Collection.Add(TmplFieldInfo)


                TmplFieldInfo = New CLS_Template_Fields
                TmplFieldInfo.Coord_X = 0
                TmplFieldInfo.Coord_Y = 0
                TmplFieldInfo.Description = "Cargo"
                TmplFieldInfo.FieldName = "SubSet_Cargo"
                TmplFieldInfo.FieldType = "AlfaNumerico"
                TmplFieldInfo.isMandatory = True
                TmplFieldInfo.Length = 50
                ' Cargo and Cod_Actividad reuse the Letter values "BJ" and "GE" that the header
                ' fields Cod_Unidad and Estado also carry.
                TmplFieldInfo.Letter = "BJ"
                TmplFieldInfo.Read_Only = False
                TmplFieldInfo.SectionType = "D"c
                TmplFieldInfo.TabIndex = 12
                Collection.Add(TmplFieldInfo)


                TmplFieldInfo = New CLS_Template_Fields
                TmplFieldInfo.Coord_X = 0
                TmplFieldInfo.Coord_Y = 0
                TmplFieldInfo.Description = "Cod_Actividad"
                TmplFieldInfo.FieldName = "SubSet_Cod_Actividad"
                TmplFieldInfo.FieldType = "AlfaNumerico"
                TmplFieldInfo.isMandatory = True
                TmplFieldInfo.Length = 50
                TmplFieldInfo.Letter = "GE"
                TmplFieldInfo.Read_Only = False
                TmplFieldInfo.SectionType = "D"c
                TmplFieldInfo.TabIndex = 16
                Collection.Add(TmplFieldInfo)

                Return Collection
            Catch ex As Exception
                ' Throw ex throws the same exception object again, but its stack trace restarts at
                ' this method, so the frames inside the Try are lost.
                Console.WriteLine("Exepcion:::" + ex.Message)
                Throw ex
            End Try
        End Function


    End Class

    ''' <summary>
    ''' Libro de Tareas
    ''' </summary>
    Public Class CLS_TaskList


        Private m_TaskListDAL As DataLayer.InternalBooks.CLS_TaskList
        ''' <summary>
        ''' Fixed book name. In this class it is a plain property and is not bound to IInternalBook.
        ''' </summary>
        Public ReadOnly Property BookName As String
            Get
                Return "eBOOK1_TaskList"
            End Get
        End Property
        Sub New()

        End Sub
    End Class

End Namespace
