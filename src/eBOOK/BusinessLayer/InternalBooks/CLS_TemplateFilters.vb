Imports System.Security.Cryptography

Imports System.Windows.Forms

Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.InternalBooks.CLS_TemplateFilters
Imports LORVAVEX.MINETRA.CoreFoundation.Common.EntityObjects



Namespace eBook.BusinessLayer.InternalBooks

''' <summary>
''' Configuraciones de las Plantillas de Libros de datos Internos
''' </summary>
Public Class CLS_TemplateFilters : Inherits CLS_InternalBook
    Implements IInternalBook

    Public objFilter As LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.InternalBooks.CLS_TemplateFilters


    Public Const m_FixedTableName As Boolean = True


    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Builds the instance from the stored filter with this id by way of Fill(Integer). An id of
    ''' zero or less loads nothing and raises no error, so the instance keeps its defaults (FilterId
    ''' 0), and a later Save inserts instead of updating.
    ''' </summary>
    Public Sub New(ByVal filterid As Integer)
        MyBase.New()
        Fill(filterid)

    End Sub

    ''' <summary>
    ''' Copies an existing data-layer filter into this instance through Fill. Passing Nothing raises
    ''' an exception whose message carries the "Declaración errónea:" prefix twice, because Fill
    ''' throws inside its own Try and then wraps the message again.
    ''' </summary>
    Public Sub New(ByVal Filter As LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.InternalBooks.CLS_TemplateFilters)
        MyBase.New()
        Fill(Filter)
    End Sub

    ''' <summary>
    ''' Returns the same fixed text as BookDescription.
    ''' </summary>
    Public ReadOnly Property BookName As String Implements IInternalBook.BookName
        Get
            Return "Configuraciones de las Plantillas de Libros de datos Internos"
        End Get
    End Property

    ''' <summary>
    ''' Retorna el Identificador de la configuración del filtro
    ''' </summary>
    <System.ComponentModel.CategoryAttribute("Data"), System.ComponentModel.Description("Indica el id de la configuración de este filtro."), System.ComponentModel.DisplayName("Id"), System.ComponentModel.Browsable(True), System.ComponentModel.ReadOnly(True), System.ComponentModel.Bindable(True), System.ComponentModel.DesignOnly(False)>
    Public Property FilterId As Integer
    ''' <summary>
    ''' Indicates the description of the filter.
    ''' </summary>
    <System.ComponentModel.CategoryAttribute("Data"), System.ComponentModel.Description("Indicates the description of the filter."), System.ComponentModel.DisplayName("Descripción"), System.ComponentModel.Browsable(True), System.ComponentModel.ReadOnly(True), System.ComponentModel.Bindable(True), System.ComponentModel.DesignOnly(False)>
    Public Property FilterDescription As String = String.Empty
    ''' <summary>
    ''' template id used to generate this filter.
    ''' </summary>
    <System.ComponentModel.CategoryAttribute("Data"), System.ComponentModel.Description("Indicates the template id used to generate this filter."), System.ComponentModel.DisplayName("Plantilla"), System.ComponentModel.Browsable(True), System.ComponentModel.ReadOnly(True), System.ComponentModel.Bindable(True), System.ComponentModel.DesignOnly(False)>
    Public Property TemplateId As Integer
    ''' <summary>
    ''' FilterSelection holds the filter text. It may still contain each asked detail's VariableName
    ''' as a placeholder until ApplyEnvironmentVariables puts the values in.
    ''' </summary>
    <System.ComponentModel.CategoryAttribute("Data"), System.ComponentModel.Description("Indicates the filter string generated for this filter."), System.ComponentModel.DisplayName("Filtro"), System.ComponentModel.Browsable(True), System.ComponentModel.ReadOnly(True), System.ComponentModel.Bindable(True), System.ComponentModel.DesignOnly(False)>
    Public Property FilterSelection As String = String.Empty
    ''' <summary>
    ''' Indicates if the filter query has been modified.
    ''' </summary>
    <System.ComponentModel.CategoryAttribute("Data"), System.ComponentModel.Description("Indicates if the filter query has been modified."), System.ComponentModel.DisplayName("Filtro Modificado"), System.ComponentModel.Browsable(True), System.ComponentModel.ReadOnly(True), System.ComponentModel.Bindable(True), System.ComponentModel.DesignOnly(False)>
    Public Property ModifiedQuery As Boolean = False

    ''' <summary>
    ''' Indica la colección de detalles del filtro.
    ''' </summary>
    <System.ComponentModel.CategoryAttribute("Data"), System.ComponentModel.Description("Indica la colección de detalles del filtro."), System.ComponentModel.DisplayName("Detalles"), System.ComponentModel.Browsable(True), System.ComponentModel.ReadOnly(True), System.ComponentModel.Bindable(True), System.ComponentModel.DesignOnly(False)>
    Public Property FilterCollection As List(Of CLS_TemplateFilters_Detail)

    ''' <summary>
    ''' Loads by id by building the data-layer object for that id and handing it to Fill(source).
    ''' Any exception is logged and thrown again with the "Declaración errónea:" prefix, so an error
    ''' raised inside Fill(source) reaches the caller with the prefix twice.
    ''' </summary>
    Private Sub Fill(ByVal id As Integer)
        Try
            If id > 0 Then
                'llenador director
                Fill(New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.InternalBooks.CLS_TemplateFilters(id))
            End If
        Catch ex As Exception
            Dim msg = String.Format("Declaración errónea: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the source as objFilter and copies its values onto this instance. Values are copied
    ''' only when the source's FilterId is above 0. A source with FilterId 0 still becomes
    ''' objFilter, but this instance keeps its defaults, and a later Save writes into that same
    ''' source object. FilterCollection stays Nothing when the source has no details.
    ''' </summary>
    Private Sub Fill(ByVal source As LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.InternalBooks.CLS_TemplateFilters)

        Dim objDetalle As CLS_TemplateFilters_Detail
        Try
            If source IsNot Nothing Then
                ' objeto de trabajo
                objFilter = source


                With objFilter
                    ' verificación de contenido
                    If .FilterId > 0 Then
                        'llenar con los datos del objeto
                        FilterId = .FilterId
                        TemplateId = .TemplateId
                        FilterDescription = .FilterDescription
                        FilterSelection = .FilterSelection
                        ModifiedQuery = .ModifiedQuery

                        'Llenar las nuevas propiedades
                        If .FilterCollection IsNot Nothing AndAlso .FilterCollection.Count > 0 Then
                            ' Each fill builds a new list, so any details this instance held
                            ' before are replaced, not merged.
                            FilterCollection = New List(Of CLS_TemplateFilters_Detail)
                            For Each item In .FilterCollection
                                ' Each data-layer detail is wrapped in a business-layer detail
                                ' built from it, so the two lists hold different objects.
                                objDetalle = New CLS_TemplateFilters_Detail(item)
                                FilterCollection.Add(objDetalle)
                            Next
                        End If
                    End If
                End With

            Else
                ' This is thrown inside the Try, so the Catch below wraps it again and the message
                ' reaches the caller as "Declaración errónea: Declaración errónea: No indico...".
                Throw New Exception("Declaración errónea: No indico un origen de datos válido")
            End If
        Catch ex As Exception
            Dim msg = String.Format("Declaración errónea: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the business properties onto objFilter, then inserts or updates through the data
    ''' layer and returns that call's Integer result unchanged. Any exception is written to the
    ''' console and thrown again.
    ''' </summary>
    Public Function Save() As Integer
        Dim result As Integer
        Try
            ' Validamos a nivel de instancia...
            If objFilter Is Nothing Then
                ' An instance that was never loaded gets a new data-layer object here. An instance
                ' that was loaded keeps writing into the object it was loaded from.
                objFilter = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.InternalBooks.CLS_TemplateFilters
            End If
            With objFilter
                ' llenar con las propiedades que se van a grabar

                .FilterDescription = FilterDescription
                .FilterId = FilterId
                .FilterSelection = FilterSelection
                .ModifiedQuery = ModifiedQuery
                .TemplateId = TemplateId
                'Nuevas propiedades del Filtro
                If FilterCollection IsNot Nothing AndAlso FilterCollection.Count > 0 Then
                    .FilterCollection = New List(Of DataLayer.CLS_TemplateFilters_Detail)
                    For Each Item In FilterCollection
                        ' Nothing entries are skipped, so the saved detail list can be shorter
                        ' than FilterCollection.
                        If Item IsNot Nothing Then
                            Dim objDetalle As New DataLayer.CLS_TemplateFilters_Detail()

                            objDetalle.Ask = Item.Ask
                            objDetalle.Concatena = Item.Concatena
                            objDetalle.DefValue = Item.DefValue
                            objDetalle.FieldBookType = Item.FieldBookType
                            objDetalle.FieldDescription = Item.FieldDescription
                            objDetalle.FieldName = Item.FieldName
                            objDetalle.Id = Item.Id
                            objDetalle.Operator = Item.Operator
                            objDetalle.SectionType = Item.SectionType
                            objDetalle.VariableName = Item.VariableName
                            ' The data-layer detail stores the environment variable as its Integer
                            ' value, so 0 means no variable, matching the "> 0" checks in
                            ' HasEnvironmentVariables and ApplyEnvironmentVariables.
                            objDetalle.EnvironmentVariable = CInt(Item.EnvironmentVariable)
                            objDetalle.FieldHelpId = Item.FieldHelpId
                            objDetalle.Obligatorio = Item.Obligatorio
                            .FilterCollection.Add(objDetalle)
                        End If
                    Next

                End If

                ' opcion de actualización o creación
                If .FilterId = 0 Then
                    result = .Insert()
                Else
                    result = .Update()
                End If
            End With
            ' retornar
        Catch ex As Exception
            Console.WriteLine("Error al intentar Guardar:" & ex.Message)
            Throw ex
        End Try
        Return result

    End Function
    ''' <summary>
    ''' Identifica si la plantilla tiene preguntas configuradas
    ''' </summary>
    Public Function HasQuestions() As Boolean
        ' Returns True at the first non-Nothing detail whose Ask is True. A Nothing or empty
        ' collection, or one whose details are all answered, gives False. FillFilter and
        ' GenerateFilterString depend on Ask being cleared once a value is supplied.
        Try

            If FilterCollection IsNot Nothing AndAlso FilterCollection.Count > 0 Then
                For Each item In FilterCollection
                    If item IsNot Nothing Then
                        If item.Ask Then
                            Return True
                        End If
                    End If
                Next
            End If
            Return False
        Catch ex As Exception
            Dim s As String = ""
            s = String.Format("Error al identificar si existen preguntas: {0}", ex.Message)
            Console.WriteLine(s)
            Throw New Exception(s)
        End Try
    End Function
    ''' <summary>
    ''' Llena las variables que requieren pregntarse
    ''' </summary>
    ''' <returns>-1 si ocurre un error y 0 si no fué acompletado.</returns>
    Public Function FillFilter(ByVal arrParams As ArrayList) As Integer
        ' intRes is both the return code and the position in arrParams. Answers are matched by
        ' position: the n-th detail that still has Ask takes arrParams(n). Example: with details A
        ' (Ask), B (no Ask) and C (Ask) and params {"x","y"}, A gets "x" and C gets "y".
        Dim intRes As Integer = 0
        Try
            If HasQuestions() AndAlso Me.FilterCollection IsNot Nothing AndAlso Me.FilterCollection.Count > 0 AndAlso arrParams IsNot Nothing AndAlso arrParams.Count > 0 Then
                For Each Item In FilterCollection
                    ' Every asked detail moves the position forward, even when no parameter is
                    ' used. A Nothing parameter leaves its detail asked, but the next asked detail
                    ' still takes the next parameter. Extra parameters are ignored, and missing
                    ' ones leave the remaining details asked.
                    If Item IsNot Nothing AndAlso Item.Ask Then
                        If intRes <= arrParams.Count - 1 Then
                            If arrParams(intRes) IsNot Nothing Then
                                ' The value is stored trimmed in DefValue and Ask is cleared. From
                                ' then on GenerateFilterString writes this value instead of the
                                ' VariableName placeholder, and HasQuestions no longer counts this
                                ' detail.
                                Item.DefValue = arrParams(intRes).ToString().Trim()
                                Item.Ask = False
                            End If
                        End If
                        intRes += 1
                    End If
                Next
            End If
            ' Returns 0 whether every question, some of them or none were filled. Only an
            ' exception gives -1.
            Return 0
        Catch ex As Exception
            ' Failures are reported on the console only. The caller sees nothing but the -1
            ' result.
            Console.WriteLine(vbLf & "fillFilter" & vbLf & ex.TargetSite.Name & vbLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Verifica las preguntas que esperan un valor de entorno.
    ''' </summary>
    Public Function HasEnvironmentVariables() As Boolean
        ' Returns True when any non-Nothing detail is still asked and has an environment-variable
        ' number above 0, which is the same test ApplyEnvironmentVariables uses to choose the
        ' details it answers.
        Try
            If FilterCollection IsNot Nothing AndAlso FilterCollection.Count > 0 Then
                For Each Item In FilterCollection
                    If Item IsNot Nothing AndAlso Item.Ask AndAlso CInt(Item.EnvironmentVariable) > 0 Then
                        Return True
                    End If
                Next
            End If
            Return False
        Catch ex As Exception
            Dim s As String = ""
            s = String.Format("Error al identificar preguntas que usan variables de entorno: {0}", ex.Message)
            Console.WriteLine(s)
            Throw New Exception(s)
        End Try
    End Function
    ''' <summary>
    ''' Aplica las variables de entorno preguntadas. 
    ''' </summary>
    Public Sub ApplyEnvironmentVariables()
        ' For each detail still asked that has an environment variable above 0, reads the
        ' variable's current value. It replaces every occurrence of the detail's VariableName in
        ' FilterSelection, stores the value in DefValue and clears Ask. Details without a variable
        ' keep their placeholders for FillFilter or the user to answer.
        Try
            If Me.FilterCollection IsNot Nothing AndAlso Me.FilterCollection.Count > 0 Then
                For Each Item In FilterCollection
                    'Si se debe preguntar, pero la pregunta es una variable de entorno,.
                    If Item.Ask AndAlso CInt(Item.EnvironmentVariable) > 0 Then
                        Dim value = CLS_EnvironmentVariables.GetEnvironmentVariableValue(Item.EnvironmentVariable)
                        Dim literal As Object = value

                        ' Only the two text-valued environment variables get their single quotes
                        ' doubled, and this escaped literal is used only in the Case Else branch
                        ' below.
                        Select Case Item.EnvironmentVariable
                            Case CLS_EnvironmentVariables.eVariable.Active_Proyect_Txt, CLS_EnvironmentVariables.eVariable.Active_Library_Txt
                                literal = EscapeLiteral(value.ToString)
                        End Select


                        ' The type is matched after trimming and upper-casing, so "caracter " is
                        ' treated like "CARACTER".
                        Select Case Item.FieldBookType.Trim().ToUpper
                            Case "CARACTER", "MEMO"
                                Dim text As String = EscapeLiteral(value.ToString)
                                ' Text values are escaped and quoted, and the operator "Like"
                                ' (matched case-sensitively) adds wildcards. Example: the value
                                ' O'Brien becomes '%O''Brien%' for Like and 'O''Brien' for any
                                ' other operator.
                                FilterSelection = Replace(FilterSelection, Item.VariableName, CStr(IIf(Item.Operator = "Like", String.Format("'%{0}%'", text), String.Format("'{0}'", text))))
                                Item.DefValue = value
                                Item.Ask = False
                            Case "FECHA"
                                ' A value that does not parse as a date leaves the placeholder in
                                ' FilterSelection and the detail still asked. A valid date is
                                ' written quoted as year-month-day with hyphens, whatever the
                                ' display culture.
                                If IsDate(value) Then
                                    FilterSelection = Replace(FilterSelection, Item.VariableName, String.Format("'{0}'", Format(CDate(value), "yyyy-MM-dd")))
                                    Item.DefValue = value
                                    Item.Ask = False
                                End If
                            Case Else
                                ' Every other type, such as NUMERICO, is inserted without quotes.
                                ' Its text is escaped only for the two text environment variables
                                ' chosen above.
                                FilterSelection = Replace(FilterSelection, Item.VariableName, literal.ToString)
                                Item.DefValue = value
                                Item.Ask = False
                        End Select

                    End If
                Next
            End If
        Catch ex As Exception
            Dim s As String = ""
            s = String.Format("Error al aplicar valores a preguntas que usan variables de entorno: {0}", ex.Message)
            Console.WriteLine(s)
            Throw New Exception(s)
        End Try
    End Sub

    ''' <summary>
    ''' Duplica las comillas simples de un valor que se escribe entre comillas simples.
    ''' </summary>
    Private Shared Function EscapeLiteral(ByVal value As String) As String
        ' Nothing is returned as Nothing, and every single quote is doubled. Example: it's becomes
        ' it''s, which stays a single literal inside '...'.
        If value Is Nothing Then
            Return value
        End If
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Genera el string de un filtro.
    ''' </summary>
    Public Shared Function GenerateFilterString(ByVal Filters As List(Of CLS_TemplateFilters_Detail), Optional UseBrackets As Boolean = True) As String
        ' Builds one condition from the details, in list order. A detail adds a fragment only when
        ' FieldName, FieldBookType, Operator and DefValue are all non-blank after trimming, even
        ' if it uses its VariableName. A Nothing in any of these four fields raises an exception,
        ' which is thrown again with the prefix. A Nothing or empty list gives String.Empty.
        Dim Express As CLS_TemplateFilters_Detail
        Dim parteString As String = String.Empty
        Dim Filtro As String = String.Empty
        Try
            If Filters IsNot Nothing AndAlso Filters.Count > 0 Then
                For Each Express In Filters
                    parteString = String.Empty
                    If Express IsNot Nothing Then
                        If Express.FieldName.Trim() <> String.Empty AndAlso Express.FieldBookType.Trim() <> String.Empty AndAlso Express.Operator.Trim() <> String.Empty AndAlso Express.DefValue.Trim() <> String.Empty Then
                            ' cuando el string se use para SQL, los valores de tipo Fecha, Texto y Memo se envuelven entre comillas simples. No ocurre
                            ' lo mismo cuando se quiera usar en SDMS.
                            If Express.FieldBookType.Trim().ToUpper() = "CARACTER" OrElse Express.FieldBookType.Trim().ToUpper() = "MEMO" Then

                                ' Text types with the operator "Like" give [Field] Like '%value%'.
                                ' Any other text operator is written as " = ", whatever Operator
                                ' holds. An answered value is escaped. An asked detail puts its
                                ' trimmed VariableName inside the quotes instead.
                                If Express.Operator = "Like" Then
                                    parteString = IIf(UseBrackets, "[", String.Empty) & Express.FieldName & IIf(UseBrackets, "] ", " ") & Express.Operator & " '%" & IIf(Express.Ask = False, EscapeLiteral(Express.DefValue), Express.VariableName.Trim()) & "%'"
                                Else
                                    parteString = IIf(UseBrackets, "[", String.Empty) & Express.FieldName & IIf(UseBrackets, "]", String.Empty) & " = '" & IIf(Express.Ask = False, EscapeLiteral(Express.DefValue), Express.VariableName.Trim()) & "'"
                                End If

                            Else
                                ' FECHA is matched as stored, without trimming or upper-casing. A
                                ' fragment is added only when DefValue parses as a date, and it
                                ' uses the detail's own operator, e.g. [Alta] >= 'value'.
                                If Express.FieldBookType = "FECHA" Then
                                    If IsDate(Express.DefValue) Then
                                        'La fecha se uso para Tablas y Plantillas por eso este string
                                        parteString = IIf(UseBrackets, "[", String.Empty) & Express.FieldName & IIf(UseBrackets, "] ", " ") & Express.Operator & " '" & IIf(Express.Ask = False, EscapeLiteral(Express.DefValue), Express.VariableName.Trim()) & "'"
                                    End If
                                Else
                                    ' An answered NUMERICO value that is not numeric stops the
                                    ' whole build with an error naming the field. Asked details
                                    ' skip this check because only their placeholder is written.
                                    If Express.Ask = False AndAlso Express.FieldBookType.Trim().ToUpper() = "NUMERICO" AndAlso Not IsNumeric(Express.DefValue) Then
                                        Throw New Exception(String.Format("Valor no numérico para el campo {0}", Express.FieldName))
                                    End If
                                    ' Any other type is written without quotes or escaping.
                                    ' Example: FieldName Importe, Operator ">" and DefValue 100
                                    ' give "[Importe] > 100", or "Importe > 100" when UseBrackets
                                    ' is False.
                                    parteString = IIf(UseBrackets, "[", String.Empty) & Express.FieldName & IIf(UseBrackets, "] ", " ") & Express.Operator & " " & IIf(Express.Ask = False, Express.DefValue, Express.VariableName.Trim())
                                End If
                            End If
                        End If

                        ' Only the Concatena of the detail being appended decides the join, so the
                        ' first fragment's Concatena is never read.
                        If parteString.Trim() <> String.Empty Then
                            If Filtro.Trim() = String.Empty Then
                                Filtro = Filtro & parteString
                            Else
                                ' "AND" in any case joins with AND. Every other value, including
                                ' blank, joins with OR. Example: ([Cliente] = 'Ana' AND [Importe]
                                ' > 100) when the second detail's Concatena is "and".
                                If Express.Concatena.Trim().ToUpper() = "AND" Then
                                    Filtro = Filtro & " AND " & parteString
                                Else
                                    Filtro = Filtro & " OR " & parteString
                                End If
                            End If
                        End If
                    End If
                Next

                ' The result is wrapped in parentheses only when at least one fragment was
                ' produced, so it can be combined safely with other conditions.
                If Filtro.Trim() <> String.Empty Then
                    Filtro = "(" & Filtro & ")"
                End If
            End If
            Return Filtro
        Catch ex As Exception
            Dim s As String = ""
            s = String.Format("Error al generar el string de un filtro: {0}", ex.Message)
            Console.WriteLine(s)
            Throw New Exception(s)
        End Try
    End Function

    ''' <summary>
    ''' Copies the array into a list and calls the list overload with the same UseBrackets. A
    ''' Nothing or empty array passes Nothing, which gives String.Empty. Errors from the list
    ''' overload are wrapped again, so their message carries the prefix twice.
    ''' </summary>
    Public Shared Function GenerateFilterString(ByVal filterCollection As CLS_TemplateFilters_Detail(), Optional UseBrackets As Boolean = True) As String
        Dim ListFilters As List(Of CLS_TemplateFilters_Detail) = Nothing
        Dim Result As String = String.Empty
        Try
            If filterCollection IsNot Nothing AndAlso filterCollection.Length > 0 Then
                ListFilters = New List(Of CLS_TemplateFilters_Detail)
                For Each item In filterCollection
                    ListFilters.Add(item)
                Next
            End If
            Result = GenerateFilterString(ListFilters, UseBrackets)
        Catch ex As Exception
            Dim s As String = ""
            s = String.Format("Error al generar el string de un filtro: {0}", ex.Message)
            Console.WriteLine(s)
            Throw New Exception(s)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Funcion publica que verifica la relacion entre un filtro y una plantilla
    ''' </summary>
    ''' <returns>Devuelve True o False</returns>
    Public Shared Function FilterisValidforTemplate(ByVal FilterId As Integer, ByVal TemplateId As Integer) As Boolean
        Try
            ' Delegates the filter/template check entirely to the data layer. Any error is thrown
            ' again with the "Declaración errónea:" prefix.
            Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.InternalBooks.CLS_TemplateFilters.FilterisValidforTemplate(FilterId, TemplateId)
        Catch ex As Exception
            Dim msg = String.Format("Declaración errónea: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Realiza una búsqueda por un objeto Filter de una configuración de una plantilla
    ''' </summary>
    Public Overloads Shared Function FindBy(FilterCfg As CLS_TemplateFilters) As List(Of CLS_TemplateFilters)
        ' Builds a data-layer search object holding only the criteria that differ from a new
        ' instance's defaults, runs the data-layer FindBy, and wraps each match in a new business
        ' object. It returns Nothing, not an empty list, when nothing matches. A Nothing FilterCfg
        ' raises an error.
        Dim dataFilter As LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.InternalBooks.CLS_TemplateFilters
        Dim Result As List(Of CLS_TemplateFilters) = Nothing
        Dim objTemp1 As CLS_TemplateFilters
        Dim objTempColl As List(Of LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.InternalBooks.CLS_TemplateFilters)
        Try
            If FilterCfg IsNot Nothing Then
                objTemp1 = New CLS_TemplateFilters
                dataFilter = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.InternalBooks.CLS_TemplateFilters
                With FilterCfg
                    ' The defaults compared against are String.Empty, 0 and False. So a
                    ' description or selection that is blank after trimming, an id of 0 and an
                    ' unset ModifiedQuery are all left out of the search. A Nothing description or
                    ' selection raises an exception here.
                    If .FilterDescription.Trim.ToUpper <> objTemp1.FilterDescription.Trim().ToUpper Then
                        dataFilter.FilterDescription = .FilterDescription
                    End If
                    If .FilterId <> objTemp1.FilterId Then
                        dataFilter.FilterId = .FilterId
                    End If
                    If .FilterSelection.Trim().ToUpper() <> objTemp1.FilterSelection.Trim().ToUpper() Then
                        dataFilter.FilterSelection = .FilterSelection
                    End If
                    If .ModifiedQuery <> objTemp1.ModifiedQuery Then
                        dataFilter.ModifiedQuery = .ModifiedQuery
                    End If
                    If .TemplateId <> objTemp1.TemplateId Then
                        dataFilter.TemplateId = .TemplateId
                    End If
                End With
                objTempColl = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.InternalBooks.CLS_TemplateFilters.FindBy(dataFilter)

                If objTempColl IsNot Nothing AndAlso objTempColl.Count > 0 Then
                    Result = New List(Of CLS_TemplateFilters)

                    For Each dataFilter In objTempColl
                        ' Each match goes through Fill, so it carries its own objFilter and can be
                        ' saved back as an update. A match whose FilterId is 0 comes back with
                        ' default values.
                        Result.Add(New CLS_TemplateFilters(dataFilter))
                    Next
                End If
            Else
                Throw New Exception("Declaración errónea: No indicó la configuración a buscar.")
            End If
        Catch ex As Exception
            Console.WriteLine("Error al intentar realizar la búsqueda:" & ex.Message)
            Throw ex
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Funcion publica que obtiene la tabla Simple
    ''' </summary>
    ''' <returns>DataTable</returns>
    Public Shared Function GetSimpleHelpByTemplate(ByVal TemplateId As Integer) As DataTable
        ' The following shared functions are direct data-layer lookups with no wrapping or error
        ' handling of their own.
        Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.InternalBooks.CLS_TemplateFilters.GetSimpleHelpByTemplate(TemplateId)
    End Function
    ''' <summary>
    ''' Funcion publica que obtiene la tabla Simple
    ''' </summary>
    ''' <returns>DataTable</returns>
    Public Shared Function GetSimpleHelpTable() As DataTable
        Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.InternalBooks.CLS_TemplateFilters.GetSimpleHelpTable()
    End Function
    ''' <summary>
    ''' Retorna el Id de filtro dado el titulo
    ''' </summary>
    ''' <param name="FilterDescription">Titulo del filtro</param>
    ''' <returns>Id de filtro</returns>
    Public Shared Function GetFilterId(ByVal FilterDescription As String) As Integer
        Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.InternalBooks.CLS_TemplateFilters.GetFilterId(FilterDescription)
    End Function
    Public Shared Function GetSimpleHelpTableActualizarProyectobyBiblioteca() As DataTable
        Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.InternalBooks.CLS_TemplateFilters.GetSimpleHelpTableActualizarProyectobyBiblioteca()
    End Function

#Region " Contrato de Cumplimiento "

    ''' <summary>
    ''' Publicar una descripción general del libro.
    ''' </summary>
    Public ReadOnly Property BookDescription As String Implements IInternalBook.BookDescription
        Get
            ' Returns the same fixed text as BookName.
            Return "Configuraciones de las Plantillas de Libros de datos Internos"
        End Get
    End Property
    ''' <summary>
    ''' Publicar la versión del libro.
    ''' </summary>
    Public ReadOnly Property Version As String Implements IInternalBook.Version
        Get
            Return "5.1.2"
        End Get
    End Property

    ''' <summary>
    ''' La tabla asociada a este contrato es creada a través de una TableStruct. 
    ''' </summary>
    ''' <remarks>
    ''' El motor de book, validará que si el libro se crea como FixedTableName, 
    ''' contenga un TableStruct y se llame 'GetTableStruct()'
    ''' en lugar de 'CreateDTB'
    ''' </remarks>
    Public ReadOnly Property FixedHeaderTable As Boolean Implements IInternalBook.FixedHeaderTable
        Get
            ' Always True. Together with GetTemplateFieldStruct, this tells the book engine to
            ' build the table from the field structure below.
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Retornar la estructura de la tabla de las TemplateFiedls
    ''' </summary>
    Public Function GetTemplateFieldStruct() As BusinessLayer.CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
        ' Builds a fixed list of 16 field definitions. The first four are header fields
        ' (SectionType "E"): TemplateId, FilterSelection, FilterDescription and ModifiedQuery. The
        ' last twelve are detail fields (SectionType "D"), and their names match the detail
        ' properties used elsewhere in this class.
        Dim TemplateFieldStruct As BusinessLayer.CLS_Template_Field_Collection

        TemplateFieldStruct = Nothing
        Try


            TemplateFieldStruct = New BusinessLayer.CLS_Template_Field_Collection

            Dim fld As CLS_Template_Fields

            ' Header fields are laid out in one column at X 5, with Y going up by 20 (5, 25, 45,
            ' 65) and TabIndex going up by 4 (0, 4, 8, 12).
            fld = New CLS_Template_Fields
            fld.Coord_X = 5
            fld.Coord_Y = 5
            fld.Description = "TemplateId"
            fld.FieldName = "TemplateId"
            fld.FieldType = "NUMERICO"
            fld.isMandatory = True
            fld.Letter = "4"
            fld.Read_Only = True
            fld.SectionType = "E"
            fld.TabIndex = 0
            TemplateFieldStruct.Add(fld)

            fld = New CLS_Template_Fields
            fld.Coord_X = 5
            fld.Coord_Y = 25
            fld.Description = "FilterSelection"
            fld.FieldName = "FilterSelection"
            fld.FieldType = "CARACTER"
            fld.isMandatory = True
            ' FilterSelection gets the longest text length, 4000, because it holds the whole
            ' generated filter string.
            fld.Length = 4000
            fld.Letter = String.Empty
            fld.Read_Only = True
            fld.SectionType = "E"
            fld.TabIndex = 4
            TemplateFieldStruct.Add(fld)

            fld = New CLS_Template_Fields
            fld.Coord_X = 5
            fld.Coord_Y = 45
            fld.Description = "Filters_Description"
            fld.FieldName = "FilterDescription"
            fld.FieldType = "CARACTER"
            fld.isMandatory = True
            fld.Length = 1000
            fld.Letter = String.Empty
            fld.Read_Only = True
            fld.SectionType = "E"
            fld.TabIndex = 8
            TemplateFieldStruct.Add(fld)

            fld = New CLS_Template_Fields
            fld.Coord_X = 5
            fld.Coord_Y = 65
            fld.Description = "ModifiedQuery"
            fld.FieldName = "ModifiedQuery"
            fld.FieldType = "NUMERICO"
            fld.isMandatory = True
            fld.Length = 0
            fld.Letter = "Y"
            fld.Read_Only = True
            fld.SectionType = "E"
            fld.TabIndex = 12
            TemplateFieldStruct.Add(fld)

            ' The detail section starts here. TabIndex starts again at 0 and goes up by 4, and no
            ' coordinates are set for detail fields.
            fld = New CLS_Template_Fields
            fld.Description = "ID Detalle Filter"
            fld.FieldName = "DetailId"
            fld.FieldType = "CARACTER"
            fld.isMandatory = True
            fld.Length = 50
            fld.Read_Only = True
            fld.SectionType = "D"
            fld.TabIndex = 0
            TemplateFieldStruct.Add(fld)

            fld = New CLS_Template_Fields
            fld.Description = "Variable"
            fld.FieldName = "VariableName"
            fld.FieldType = "CARACTER"
            fld.Length = 20
            fld.isMandatory = True
            fld.Read_Only = True
            fld.SectionType = "D"
            fld.TabIndex = 4
            TemplateFieldStruct.Add(fld)

            fld = New CLS_Template_Fields
            fld.Description = "Nombre Variable"
            fld.FieldName = "FieldName"
            fld.FieldType = "CARACTER"
            fld.Length = 50
            fld.isMandatory = True
            fld.Read_Only = True
            fld.SectionType = "D"
            fld.TabIndex = 8
            TemplateFieldStruct.Add(fld)

            fld = New CLS_Template_Fields
            fld.Description = "Descripción"
            fld.FieldName = "FieldDescription"
            fld.FieldType = "CARACTER"
            fld.Length = 50
            fld.isMandatory = True
            fld.Read_Only = True
            fld.SectionType = "D"
            fld.TabIndex = 12
            TemplateFieldStruct.Add(fld)

            fld = New CLS_Template_Fields
            fld.Description = "Tipo Dato Filter"
            fld.FieldName = "FieldBookType"
            fld.FieldType = "CARACTER"
            fld.Length = 20
            fld.isMandatory = True
            fld.Read_Only = True
            fld.SectionType = "D"
            fld.TabIndex = 16
            TemplateFieldStruct.Add(fld)

            fld = New CLS_Template_Fields
            fld.Description = "Operador Filter"
            fld.FieldName = "Operator"
            fld.FieldType = "CARACTER"
            fld.Length = 8
            fld.isMandatory = True
            fld.Read_Only = True
            fld.SectionType = "D"
            fld.TabIndex = 20
            TemplateFieldStruct.Add(fld)

            fld = New CLS_Template_Fields
            fld.Description = "Valor por Defecto"
            fld.FieldName = "DefValue"
            fld.FieldType = "CARACTER"
            fld.Length = 30
            fld.isMandatory = True
            fld.Read_Only = True
            fld.SectionType = "D"
            fld.TabIndex = 24
            TemplateFieldStruct.Add(fld)


            fld = New CLS_Template_Fields
            fld.Description = "Definición del Filtro"
            fld.FieldName = "Filter_Definition"
            fld.FieldType = "CARACTER"
            fld.Length = 1000
            fld.isMandatory = True
            fld.Read_Only = True
            fld.SectionType = "D"
            fld.TabIndex = 28
            TemplateFieldStruct.Add(fld)

            fld = New CLS_Template_Fields
            fld.Description = "Preguntar"
            fld.FieldName = "Ask"
            fld.FieldType = "NUMERICO"
            fld.Letter = "B"
            fld.isMandatory = True
            fld.Read_Only = True
            fld.SectionType = "D"
            fld.TabIndex = 32
            TemplateFieldStruct.Add(fld)

            fld = New CLS_Template_Fields
            fld.Description = "Columna Obligatoria"
            fld.FieldName = "MandatoryColumn"
            fld.FieldType = "NUMERICO"
            fld.Letter = "B"
            fld.isMandatory = True
            fld.Read_Only = True
            fld.SectionType = "D"
            fld.TabIndex = 36
            TemplateFieldStruct.Add(fld)

            fld = New CLS_Template_Fields
            fld.Description = "Selector Tabla"
            fld.Documentation = "Selector de la tabla del filtro"
            fld.FieldName = "TableSelector"
            fld.FieldType = "NUMERICO"
            fld.Letter = "D"
            ' TableSelector and EnvironmentVariable are the only optional fields. Every other
            ' definition is mandatory, and every definition is read-only.
            fld.isMandatory = False
            fld.Read_Only = True
            fld.SectionType = "D"
            fld.TabIndex = 40
            TemplateFieldStruct.Add(fld)

            fld = New CLS_Template_Fields
            fld.Description = "Variable de entorno"
            fld.Documentation = "Variable de entorno que responde la pregunta"
            fld.FieldName = "EnvironmentVariable"
            fld.FieldType = "NUMERICO"
            fld.Letter = "F"
            fld.isMandatory = False
            fld.Read_Only = True
            fld.SectionType = "D"
            fld.TabIndex = 44
            ' A default of 0 means no environment variable, so new details are skipped by
            ' HasEnvironmentVariables and ApplyEnvironmentVariables until a positive number is
            ' set.
            fld.DefaultValue = 0
            TemplateFieldStruct.Add(fld)

        Catch ex As Exception
            ' Any failure is thrown again with the prefix, so callers never receive a partly
            ' filled structure; a normal return always carries all 16 definitions.
            Dim msg = String.Format("Declaración errónea: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
        Return TemplateFieldStruct
    End Function
#End Region
End Class
End Namespace
