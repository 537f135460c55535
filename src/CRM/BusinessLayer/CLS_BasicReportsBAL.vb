Imports LORVAVEX.MINETRA.CoreFoundation.CRM.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace CRM.BusinessLayer

    ''' <summary>
    ''' Componente para la verificación de los reportes básicos.
    ''' </summary>
    ''' <remarks>Por el momento provee la verificación en el momento de arranque de aplicación.
    ''' Podrían incluirse métodos para el reseteo o la instalación forzada de los reportes a la última versión.
    ''' </remarks>
    Public Class CLS_BasicReportsBAL

#Region "Nombres de los reportes"
        Public Const PendingActivitiesReportName As String = "ActividadesPendientes"
        Public Const CompletedActivitiesReportName As String = "ActividadesTerminadas"
        Public Const PendingsByExecutivesReportName As String = "PendientesxEjecutiva"
        Public Const CompaniesAndContactsReportName As String = "EmpresasyContactos"
        Public Const AllCompaniesReportName As String = "TodasEmpresas"
        Public Const CompaniesByExecutivesReportName As String = "EmpresasxEjecutiva"
        Public Const CompaniesByCoreBusinessReportName As String = "EmpresasxGiro"
#End Region

        ''' <summary>
        ''' Verifica que los reportes básicos estén definidos en el sistema y que correspondan a la última versión compilada de los mismos.
        ''' </summary>
        ''' <returns>Un valor de verdad para el resultado booleano de la operación</returns>
        ''' <remarks>Arroja una excepción si hay problemas de formato o falta de actualización en los reportes, en cuyo caso el programa generalmente aborta.</remarks>
        Public Shared Function VerifyBaseReports() As Boolean
            ' The checks run in this order and stop at the first exception. Reports already saved
            ' by earlier steps stay in place.
            Try
                VerifyPendingActivitiesReport()
                VerifyCompletedActivitiesReport()
                VerifyPendingsByExecutivesReport()
                VerifyCompanyContactsView()
                VerifyCompaniesAndContactsReport()
                VerifyAllCompaniesReport()
                VerifyCompaniesByExecutivesReport()
                VerifyCompaniesByCoreBusinessReport()

                Return True
            Catch ex As Exception
                Dim Msg As String
                ' VerifyCompanyContactsView wraps its own failure in this same text, so its error
                ' reaches the caller with the message nested twice.
                Msg = String.Format("Error al verificar los reportes base del CRM [{0}], se abortará la aplicación.", ex.Message)
                Console.WriteLine(Msg)
                ' The message is also written to the console, because the exception is expected to
                ' end the application.
                Throw New Exception(Msg)
            End Try
        End Function

        ''' <summary>
        ''' Verifica que el reporte de número 4 esté disponible. Incluye las preguntas necesarias.
        ''' </summary>
        ''' <returns>Id del reporte generado. 0 Si el reporte ya existe y no realizó ninguna acción</returns>
        Public Shared Function VerifyPendingActivitiesReport() As Integer
            Dim BusinessObject As New CLS_ReportBAL
            Dim ReportInfo As CLS_ReportInfo
            Dim Questions As List(Of CLS_ReportQuestionInfo)
            Dim QuestionInfo As CLS_ReportQuestionInfo

            'Verificar que el reporte está creado
            ReportInfo = BusinessObject.GetReport(PendingActivitiesReportName)

            ' A missing report or an Id of 0 or less counts as absent. An existing report is left
            ' untouched: its SQL and questions are not compared or updated.
            If (ReportInfo Is Nothing) OrElse ReportInfo.Id <= 0 Then
                ReportInfo = New CLS_ReportInfo
                ReportInfo.Name = PendingActivitiesReportName
                ReportInfo.Description = "Actividades Pendientes"
                ReportInfo.ReportType = CLS_ReportInfo.eReportType.Standard
                ReportInfo.SQLStatement = CLS_BasicReportsDAL.GetPendingActivitiesReportScript
                Questions = New List(Of CLS_ReportQuestionInfo)
                QuestionInfo = New CLS_ReportQuestionInfo
                ' The question lists are passed to Save together with the report, so both are
                ' created in a single call.
                QuestionInfo.CompareOperator = "="
                QuestionInfo.FilterPrompt = "Enter the user's initials"
                QuestionInfo.FilterName = "initials"
                QuestionInfo.FieldType = "Id"
                Questions.Add(QuestionInfo)

                QuestionInfo = New CLS_ReportQuestionInfo
                QuestionInfo.CompareOperator = "="
                QuestionInfo.FilterPrompt = "Escoger Compañía"
                QuestionInfo.FilterName = "companyiId"
                QuestionInfo.FieldType = "Id"
                Questions.Add(QuestionInfo)

                ' When the report already exists, execution falls past this If with no Return, so
                ' the function returns Integer's default of 0.
                Return BusinessObject.Save(ReportInfo, Questions)
            End If

        End Function

        ''' <summary>
        ''' Verifica que el reporte de número 4 esté disponible. Incluye las preguntas necesarias.
        ''' </summary>
        ''' <returns>Id del reporte generado. 0 Si el reporte ya existe y no realizó ninguna acción</returns>
        Public Shared Function VerifyCompletedActivitiesReport() As Integer
            Dim BusinessObject As New CLS_ReportBAL
            Dim ReportInfo As CLS_ReportInfo
            Dim PasswordsBusinessObject As CLS_PasswordsTable
            Dim Questions As List(Of CLS_ReportQuestionInfo)
            Dim QuestionInfo As CLS_ReportQuestionInfo

            'Verificar que el reporte está creado
            ReportInfo = BusinessObject.GetReport(CompletedActivitiesReportName)

            If (ReportInfo Is Nothing) OrElse ReportInfo.Id <= 0 Then
                ReportInfo = New CLS_ReportInfo
                ReportInfo.Name = CompletedActivitiesReportName
                ReportInfo.Description = "Actividades ya realizadas"
                ReportInfo.ReportType = CLS_ReportInfo.eReportType.Standard
                ReportInfo.SQLStatement = CLS_BasicReportsDAL.GetCompletedActivitiesReportScript()
                ' Definir las preguntas del reporte
                PasswordsBusinessObject = New CLS_PasswordsTable()
                Questions = New List(Of CLS_ReportQuestionInfo)
                QuestionInfo = New CLS_ReportQuestionInfo
                QuestionInfo.CompareOperator = "="
                QuestionInfo.FilterPrompt = "Escoja las iniciales"
                QuestionInfo.FilterName = "Initials"
                ' LookUp questions take their choices from the help referenced by HelpId. The "Id"
                ' questions below set no HelpId.
                QuestionInfo.FieldType = "LookUp"
                QuestionInfo.HelpId = PasswordsBusinessObject.GetOrCreateHelpByInitials
                Questions.Add(QuestionInfo)

                QuestionInfo = New CLS_ReportQuestionInfo
                QuestionInfo.CompareOperator = "="
                QuestionInfo.FilterPrompt = "Enter the user's initials"
                QuestionInfo.FilterName = "initials"
                QuestionInfo.FieldType = "Id"
                Questions.Add(QuestionInfo)

                QuestionInfo = New CLS_ReportQuestionInfo
                QuestionInfo.CompareOperator = "="
                QuestionInfo.FilterPrompt = "Escoger Compañía"
                QuestionInfo.FilterName = "companyiId"
                QuestionInfo.FieldType = "Id"
                Questions.Add(QuestionInfo)


                ' When the report already exists, the function returns 0, the Integer default.
                Return BusinessObject.Save(ReportInfo, Questions)
            End If

        End Function

        ''' <summary>
        ''' Verifica que el reporte de número 6 esté disponible. Incluye las preguntas necesarias.
        ''' </summary>
        ''' <returns>Id del reporte generado. 0 Si el reporte ya existe y no realizó ninguna acción</returns>
        Public Shared Function VerifyPendingsByExecutivesReport() As Integer
            Dim BusinessObject As New CLS_ReportBAL
            Dim ReportInfo As CLS_ReportInfo
            Dim PasswordsBusinessObject As CLS_PasswordsTable
            Dim Questions As List(Of CLS_ReportQuestionInfo)
            Dim QuestionInfo As CLS_ReportQuestionInfo

            'Verificar que el reporte está creado
            ReportInfo = BusinessObject.GetReport(PendingsByExecutivesReportName)

            If (ReportInfo Is Nothing) OrElse ReportInfo.Id <= 0 Then
                ReportInfo = New CLS_ReportInfo
                ReportInfo.Name = PendingsByExecutivesReportName
                ReportInfo.Description = "Actividades pendientes de una ejecutiva"
                ReportInfo.ReportType = CLS_ReportInfo.eReportType.Standard
                ReportInfo.SQLStatement = CLS_BasicReportsDAL.GetPendingsByExecutivesReportScript()

                PasswordsBusinessObject = New CLS_PasswordsTable()
                Questions = New List(Of CLS_ReportQuestionInfo)

                QuestionInfo = New CLS_ReportQuestionInfo
                QuestionInfo.CompareOperator = "="
                QuestionInfo.FilterPrompt = "Escoja las iniciales"
                QuestionInfo.FilterName = "Initials"
                QuestionInfo.FieldType = "LookUp"
                ' This report uses the same three questions as the completed-activities report,
                ' with the help tied to initials.
                QuestionInfo.HelpId = PasswordsBusinessObject.GetOrCreateHelpByInitials
                Questions.Add(QuestionInfo)

                QuestionInfo = New CLS_ReportQuestionInfo
                QuestionInfo.CompareOperator = "="
                QuestionInfo.FilterPrompt = "Enter the user's initials"
                QuestionInfo.FilterName = "initials"
                QuestionInfo.FieldType = "Id"
                Questions.Add(QuestionInfo)

                QuestionInfo = New CLS_ReportQuestionInfo
                QuestionInfo.CompareOperator = "="
                QuestionInfo.FilterPrompt = "Escoger Compañía"
                QuestionInfo.FilterName = "companyiId"
                QuestionInfo.FieldType = "Id"
                Questions.Add(QuestionInfo)

                ' When the report already exists, the function returns 0, the Integer default.
                Return BusinessObject.Save(ReportInfo, Questions)
            End If

        End Function

        ''' <summary>
        ''' Verifica las vistas utilizadas para reportes sobre las companias y contactos
        ''' </summary>
        ''' <returns>Id del reporte generado. 0 Si el reporte ya existe y no realizó ninguna acción</returns>
        Public Shared Function VerifyCompanyContactsView() As Integer
            ' The script result is converted with CType, so a value that cannot become an Integer
            ' throws and is rethrown with the abort message.
            Try
                Return CType(CLS_BasicReportsDAL.GetCompanyContactsViewScript, Integer)
            Catch ex As Exception
                Dim Msg As String
                Msg = String.Format("Error al verificar los reportes base del CRM [{0}], se abortará la aplicación.", ex.Message)
                Console.WriteLine(Msg)
                Throw New Exception(Msg)
            End Try
        End Function

        ''' <summary>
        ''' Verifica que el reporte de Empresas y Contactos esté disponible. Incluye las preguntas necesarias.
        ''' (Esta definido como un concatenado)
        ''' </summary>
        ''' <returns>Id del reporte generado. 0 Si el reporte ya existe y no realizó ninguna acción</returns>
        Public Shared Function VerifyCompaniesAndContactsReport() As Integer
            Dim BusinessObject As New CLS_ReportBAL
            Dim ReportInfo As CLS_ReportInfo

            'Verificar que el reporte está creado
            ReportInfo = BusinessObject.GetReport(CompaniesAndContactsReportName)

            ' This report is saved with an empty question list, so it runs without filter prompts.
            If (ReportInfo Is Nothing) OrElse ReportInfo.Id <= 0 Then
                ReportInfo = New CLS_ReportInfo
                ReportInfo.Name = CompaniesAndContactsReportName
                ReportInfo.Description = "Listado de Empresas y Contactos"
                ReportInfo.ReportType = CLS_ReportInfo.eReportType.Standard
                ReportInfo.SQLStatement = CLS_BasicReportsDAL.GetCompaniesAndContactsReportScript
                Dim Questions As New List(Of CLS_ReportQuestionInfo)
                Return BusinessObject.Save(ReportInfo, Questions)
            End If

        End Function

        ''' <summary>
        ''' This follows the same rule as the other checks: the report is created with no questions
        ''' when it is missing, and 0 is returned when it exists.
        ''' </summary>
        Public Shared Function VerifyAllCompaniesReport() As Integer
            Dim BusinessObject As New CLS_ReportBAL
            Dim ReportInfo As CLS_ReportInfo

            'Verificar que el reporte está creado
            ReportInfo = BusinessObject.GetReport(AllCompaniesReportName)

            If (ReportInfo Is Nothing) OrElse ReportInfo.Id <= 0 Then
                ReportInfo = New CLS_ReportInfo
                ReportInfo.Name = AllCompaniesReportName
                ReportInfo.Description = "Listado de Empresas"
                ReportInfo.ReportType = CLS_ReportInfo.eReportType.Standard
                ReportInfo.SQLStatement = CLS_BasicReportsDAL.GetAllCompaniesReportScript
                Dim Questions As New List(Of CLS_ReportQuestionInfo)
                Return BusinessObject.Save(ReportInfo, Questions)
            End If

        End Function
        ''' <summary>
        ''' Verifica que el reporte de Empresas por ejecutivas esté disponible. Incluye las preguntas necesarias.
        ''' </summary>
        ''' <returns>Id del reporte generado. 0 Si el reporte ya existe y no realizó ninguna acción</returns>
        Public Shared Function VerifyCompaniesByExecutivesReport() As Integer
            Dim BusinessObject As New CLS_ReportBAL
            Dim ReportInfo As CLS_ReportInfo
            Dim PasswordsBusinessObject As CLS_PasswordsTable
            Dim Questions As List(Of CLS_ReportQuestionInfo)
            Dim QuestionInfo As CLS_ReportQuestionInfo

            'Verificar que el reporte está creado
            ReportInfo = BusinessObject.GetReport(CompaniesByExecutivesReportName)

            If (ReportInfo Is Nothing) OrElse ReportInfo.Id <= 0 Then
                ReportInfo = New CLS_ReportInfo
                ReportInfo.Name = CompaniesByExecutivesReportName
                ReportInfo.Description = "Listado de Empresas por Ejecutivas"
                ReportInfo.ReportType = CLS_ReportInfo.eReportType.Standard
                ReportInfo.SQLStatement = CLS_BasicReportsDAL.GetCompaniesByExecutivesReportScript
                PasswordsBusinessObject = New CLS_PasswordsTable()
                Questions = New List(Of CLS_ReportQuestionInfo)
                QuestionInfo = New CLS_ReportQuestionInfo
                QuestionInfo.CompareOperator = "="
                QuestionInfo.FilterPrompt = "Escoja las iniciales"
                QuestionInfo.FilterName = "Initials"
                QuestionInfo.FieldType = "LookUp"
                ' Unlike the other executive reports, this lookup takes its HelpId from the
                ' name-based help instead of the initials help.
                QuestionInfo.HelpId = PasswordsBusinessObject.GetOrCreateHelpByName

                Questions.Add(QuestionInfo)

                Return BusinessObject.Save(ReportInfo, Questions)
            End If
        End Function

        Public Shared Function VerifyCompaniesByCoreBusinessReport() As Integer
            Dim BusinessObject As New CLS_ReportBAL
            Dim ReportInfo As CLS_ReportInfo
            Dim PasswordsBusinessObject As CLS_PasswordsTable
            Dim Questions As List(Of CLS_ReportQuestionInfo)
            Dim QuestionInfo As CLS_ReportQuestionInfo

            ' Id 0 or less counts as missing, the same as in the other checks.
            ReportInfo = BusinessObject.GetReport(CompaniesByCoreBusinessReportName)

            If (ReportInfo Is Nothing) OrElse (ReportInfo.Id <= 0) Then
                ReportInfo = New CLS_ReportInfo()
                With ReportInfo
                    .Name = CompaniesByCoreBusinessReportName
                    .Description = "Empresas por Giro"
                    .ReportType = CLS_ReportInfo.eReportType.Standard
                    .SQLStatement = CLS_BasicReportsDAL.GetCompaniesByCoreBusinessReportScript
                End With

                PasswordsBusinessObject = New CLS_PasswordsTable
                Questions = New List(Of CLS_ReportQuestionInfo)
                QuestionInfo = New CLS_ReportQuestionInfo
                With QuestionInfo
                    .CompareOperator = "="
                    .FilterPrompt = "Seleccione el giro"
                    .FilterName = "corebusiness"
                    .FieldType = "LookUp"
                    ' The help for business lines comes from a shared method on
                    ' CLS_CoreBusiness_BAL, not from the CLS_PasswordsTable instance created
                    ' above.
                    .HelpId = CLS_CoreBusiness_BAL.GetOrCreateHelp
                End With
                Questions.Add(QuestionInfo)

                ' When the report already exists, execution falls through to the end of the
                ' function, which returns 0.
                Return BusinessObject.Save(ReportInfo, Questions)
            End If
        End Function

    End Class
End Namespace
