#Region "using"
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports System.Text.RegularExpressions

#End Region

Namespace eBook.BusinessLayer
''' <summary>
''' Copies menu, ribbon and report definitions between libraries. Several methods switch
''' PROCNASA.GLOBAL.CONFIG connection strings and leave them switched, so results depend on call
''' order. Two copies running at once would switch each other's connections. Menus and Ribbon must
''' hold the source snapshots before SaveMenu or SaveRibbon run.
''' </summary>
Public Class CLS_ChkLibrary_BAL
#Region "Member"
    Private _dal As New DataLayer.CLS_ChkLibrary_DAL
    Private _books As New Dictionary(Of Integer, Dictionary(Of Integer, String))
    Public ListMenuId As New List(Of Integer)
    Public ListRibbonId As New List(Of Integer)
    Private _listPageSort As List(Of String)
    Public Enum TypeRibbon
        Page = 0
        Group = 1
        Item = 2
    End Enum
#End Region

#Region "Properties"
    ''' <summary>
    ''' CopyReport and UpdateReport read the source from this connection, and use it as the target
    ''' when none is given.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return Me._dal.ConnectionString
        End Get
        Set(ByVal value As String)
            Me._dal.ConnectionString = value
        End Set
    End Property
    Public Property ListPageSort As List(Of String)
        Get
            Return _listPageSort
        End Get
        Set(value As List(Of String))
            _listPageSort = value
        End Set
    End Property
    Private _menus As DataTable
    Public Property Menus As DataTable
        Get
            Return _menus
        End Get
        Set(value As DataTable)
            _menus = value
        End Set
    End Property
    Private _ribbon As DataTable
    Public Property Ribbon As DataTable
        Get
            Return _ribbon
        End Get
        Set(value As DataTable)
            _ribbon = value
        End Set
    End Property

    Private _menuParentId As New Dictionary(Of String, List(Of Integer))
    Public Property MenuParentId As Dictionary(Of String, List(Of Integer))
        Get
            Return _menuParentId
        End Get
        Set(value As Dictionary(Of String, List(Of Integer)))
            _menuParentId = value
        End Set
    End Property
    Private _ribbonParentId As New Dictionary(Of String, List(Of Integer))
    Public Property RibbonParentId As Dictionary(Of String, List(Of Integer))
        Get
            Return _ribbonParentId
        End Get
        Set(value As Dictionary(Of String, List(Of Integer)))
            _ribbonParentId = value
        End Set
    End Property
#End Region

#Region "funciones para trabajar con las tablas"
    ''' <summary>
    ''' verificar que exista la tabla
    ''' </summary>
    Public Function ExistTableName(ByVal TableName As String, Optional ByVal NewConnectionString As String = "") As Boolean
        Try
            Return Me._dal.ExistTableName(TableName, NewConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.ExistTableName()>>{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' permite ejecutar la consulta en la base de datos
    ''' </summary>
    Public Function ExecuteQuery(ByVal SQL As String) As String
        Try
            Return Me._dal.GetHeaderTableName(SQL, String.Empty)
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.ExecuteQuery()>>{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' devuelve el nombre de la tabla header del libro
    ''' </summary>
    Public Function GetHeaderTableName(ByVal SQL As String, Optional ByVal NewConnectionString As String = "") As Object
        Try
            Return Me._dal.GetHeaderTableName(SQL, NewConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.GetHeaderTableName()>>{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' devuelve el nombre de la tabla detail del libro
    ''' </summary>
    Public Function GetDetailtableName(ByVal SQL As String, Optional ByVal NewConnectionString As String = "") As Object
        Try
            Return Me._dal.GetDetailtableName(SQL, NewConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.GetHeaderTableName()>>{0}", ex.Message))
        End Try
    End Function

#End Region

#Region "metodos"
    ''' <summary>
    '''  Nuevo metodo para Chknet
    ''' </summary>
    ''' <param name="ReportId">Id del reporte que se desea copiar</param>
    ''' <param name="NewReportName"> Nuevo nombre del reporte copiado</param>
    ''' <param name="NewConnectionString">Nueva conexion donde se desea copiar el reporte</param>
    ''' <returns>Id del nuevo reporte</returns>
    Public Function CopyReport(ByVal ReportId As Integer, ByVal NewReportName As String, ByVal NewConnectionString As String, ByVal SQL As String, ByVal overwrite As Boolean) As Integer
        ' Copies a report from this instance's library to NewConnectionString under NewReportName
        ' and returns the new id. An empty NewConnectionString copies within the same library.
        If String.IsNullOrEmpty(NewConnectionString) Then
            NewConnectionString = Me.ConnectionString
        End If
        Dim rp As New CLS_ReportBAL
        rp.ConnectionString = Me.ConnectionString
        ''reporte a copiar
        Dim ReportInfo As CLS_ReportInfo = rp.GetReport(ReportId)

        ''Definicion  de cada variable sacada
        Dim VarQuestions As List(Of CLS_ReportQuestionInfo) = rp.GetReportVariables(ReportId)

        Dim targetHelps As CLS_HELP
        '' si tine variables
        If VarQuestions IsNot Nothing AndAlso VarQuestions.Count > 0 Then
            ''Busco los helps que tenga
            Dim sourceHelps As New CLS_HELP
            sourceHelps.ConnectionString = Me.ConnectionString

            targetHelps = New CLS_HELP
            targetHelps.ConnectionString = NewConnectionString
            Dim oldHelp As CLS_TabEstInfo
            For Each variable As CLS_ReportQuestionInfo In VarQuestions
                ' Help windows are matched in the target by Description and inserted with Id 0
                ' when missing. The variable's HelpId is changed in place. This runs before the
                ' report is checked, so helps are copied even if the report then proves missing.
                If variable.HelpId > 0 Then
                    oldHelp = sourceHelps.GetHelp(variable.HelpId)
                    variable.HelpId = targetHelps.GetHelpId(oldHelp.Description)
                    If variable.HelpId <= 0 Then
                        oldHelp.Id = 0
                        variable.HelpId = targetHelps.Save(oldHelp)
                    End If
                End If
            Next
        End If

        If ReportInfo IsNot Nothing AndAlso ReportInfo.Id > 0 Then
            ''publiacion del reporte 
            Dim rps As New CLS_ReportBAL
            rps.ConnectionString = NewConnectionString
            ''si no indico ninguna accion 
            If overwrite = True Then
                ReportInfo.SQLStatement = SQL
            Else 'Actualizo los libros 
                ReportInfo.SQLStatement = New CLS_ChkLibrary_BAL With {.ConnectionString = NewConnectionString}.ReplaceSQLBooks(ReportInfo.SQLStatement)
            End If
            ' Id 0 makes CopyReport create a new report.
            ReportInfo.Id = 0
            Return rps.CopyReport(ReportInfo, VarQuestions, NewReportName)
        Else : Throw New Exception("Error, el reporte que selecciono no existe en base de datos")
        End If

    End Function


    ''' <summary>
    ''' Like CopyReport, but saves over NewReportId in the target with the caller's SQL instead of
    ''' creating a report.
    ''' </summary>
    Public Function UpdateReport(ByVal ReportId As Integer, ByVal NewReportId As Integer, ByVal SQL As String, ByVal NewConnectionString As String) As Integer
        Try
            If String.IsNullOrEmpty(NewConnectionString) Then
                NewConnectionString = Me.ConnectionString
            End If
            Dim rp As New CLS_ReportBAL
            rp.ConnectionString = Me.ConnectionString
            Dim ReportInfo As CLS_ReportInfo = rp.GetReport(ReportId)


            ''Definicion  de cada variable sacada
            Dim VarQuestions As List(Of CLS_ReportQuestionInfo) = rp.GetReportVariables(ReportId)

            '' si tine variables
            If VarQuestions IsNot Nothing AndAlso VarQuestions.Count > 0 Then
                ''Busco los helps que tenga

                Dim sourceHelps As New CLS_HELP
                sourceHelps.ConnectionString = Me.ConnectionString
                Dim targetHelps As New CLS_HELP
                targetHelps.ConnectionString = NewConnectionString
                Dim helpold As CLS_TabEstInfo
                For Each variable As CLS_ReportQuestionInfo In VarQuestions
                    If variable.HelpId > 0 Then
                        helpold = sourceHelps.GetHelp(variable.HelpId)
                        variable.HelpId = targetHelps.GetHelpId(helpold.Description)
                        If variable.HelpId <= 0 Then
                            helpold.Id = 0
                            variable.HelpId = targetHelps.Save(helpold)
                        End If
                    End If
                Next
            End If

            If ReportInfo IsNot Nothing AndAlso ReportInfo.Id > 0 Then
                ''publiacion del reporte 
                Dim rps As New CLS_ReportBAL
                rps.ConnectionString = NewConnectionString
                ReportInfo.Id = NewReportId
                ReportInfo.SQLStatement = SQL
                Return rps.Save(ReportInfo, VarQuestions)

            Else : Throw New Exception("Error, el reporte que selecciono no existe en base de datos")
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.UpdateReport>>{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Rewrites SQL that opens with a &lt;Books&gt;…&lt;/Books&gt; list naming the books it uses.
    ''' Each listed name in the SQL body is replaced with the table name from GetHeaderTableName or
    ''' GetDetailtableName, called without a connection string, and the list is put back in front.
    ''' SQL that lacks either tag comes back unchanged.
    ''' </summary>
    Public Function ReplaceSQLBooks(ByVal SQLFileText As String) As String
        Try

            ''Reemplazo los libros por sus nuevos nombres 
            Dim NewSQLFileText As String = SQLFileText
            If SQLFileText.Contains("<Books>") AndAlso SQLFileText.Contains("</Books>") Then
                ' The start is 9 past "<Books>", a 7-character tag, so the two characters right
                ' after the tag are skipped as well.
                Dim iniciotag As Integer = SQLFileText.IndexOf("<Books>") + 9
                Dim fintag As Integer = SQLFileText.IndexOf("</Books>")
                ' The slice length fintag + 9 is counted from index 0, so the list is expected at
                ' the very start of the SQL. It then covers "</Books>" and one more character. The
                ' list is cut out of the body before any replacing, so it is not rewritten itself.
                Dim tag As String = SQLFileText.Substring(SQLFileText.IndexOf("<Books>"), fintag + 9).Trim
                SQLFileText = SQLFileText.Substring(iniciotag, fintag - iniciotag).Trim
                NewSQLFileText = NewSQLFileText.Replace(tag, String.Empty)
                ' Entries are comma-separated, and blank entries are skipped.
                Dim books As String() = SQLFileText.Split(",")
                For i As Integer = 0 To books.Length - 1
                    Dim book As String = books(i)
                    'si el libro no tiene datos continuo con el arreglo
                    If String.IsNullOrEmpty(book.Trim) Then
                        Continue For
                    End If

                    Dim NewtableBookNam As String = String.Empty
                    Dim tipo As String = String.Empty
                    ' "name|HEADER" or "name|DETAIL" picks the table kind explicitly. An entry
                    ' with more than one "|", or a kind that is neither, ends with no name and
                    ' throws below.
                    If book.Contains("|") Then
                        Dim s = book.Trim.Split("|")
                        If s.Count = 2 Then
                            ''si encucntra el separador | nos da la infomacion para los que quitaron el sufijo de la tabla
                            tipo = s(1).Trim.ToUpper
                            If tipo.Contains("HEADER") Then
                                NewtableBookNam = Me.GetHeaderTableName(s(0).Trim.Replace("<", String.Empty).Replace(">", String.Empty))
                            End If
                            If tipo.Contains("DETAIL") Then
                                NewtableBookNam = Me.GetDetailtableName(s(0).Trim.Replace("<", String.Empty).Replace(">", String.Empty))
                            End If
                            tipo = s(0).Trim
                        End If
                    Else
                        ' Entries without "|" take the kind from their own text and default to the
                        ' header table. Angle brackets are stripped before the lookup.
                        tipo = book.Trim
                        ''manejm los libros que no tienen sufijo 
                        If tipo.Contains("HEADER") Then
                            NewtableBookNam = Me.GetHeaderTableName(book.Trim.Replace("<", String.Empty).Replace(">", String.Empty))
                        ElseIf tipo.Contains("DETAIL") Then
                            NewtableBookNam = Me.GetDetailtableName(book.Trim.Replace("<", String.Empty).Replace(">", String.Empty))
                        Else
                            NewtableBookNam = Me.GetHeaderTableName(book.Trim.Replace("<", String.Empty).Replace(">", String.Empty))
                        End If
                    End If
                    If Not String.IsNullOrEmpty(NewtableBookNam) Then
                        ' For "|" entries the text replaced in the SQL is the part before "|". For
                        ' plain entries it is the whole trimmed entry.
                        NewSQLFileText = NewSQLFileText.Replace(tipo, NewtableBookNam)
                    Else
                        ' One book with no table name stops the whole rewrite.
                        Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.SaveReport()>>No se encontro el nombre del libro para {0}", book))
                    End If
                Next
                ' The list removed above is put back in front of the rewritten SQL.
                Return tag + NewSQLFileText
            Else
                Return SQLFileText
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.SaveReport()>>{0}", ex.Message))
        End Try
    End Function
#End Region

#Region "Utilities"

#Region "Menu"
#Region "SaveMenu"

    ''' <summary>
    ''' Copies one menu item and its chain of ancestors from the source Estuder database to the
    ''' target. Returns the target id, or 0 when the program is not in the target library. No return
    ''' type is declared, so the result is an Object.
    ''' </summary>
    Public Function SaveMenu(ByVal MenuId As Integer, ByVal OldConfig99Info As CLS_Config99, ByVal NewConfig99Info As CLS_Config99, ByVal Overwrite As Boolean, Optional ByVal VerifyMenu As Boolean = True)
        Try


            Dim Menubal As New CLS_MENU
            Menubal.ConnectionString = OldConfig99Info.EstuderConnectionString
            Dim MenuInfo As CLS_MenuInfo = Menubal.GetEntityObject(MenuId)
            Dim ListParentInfo As New List(Of CLS_MenuInfo)
            Dim ProgramCode As String = String.Empty
            '' se busca el padre al item des menu para agregarlo como tambien, ademas busca los padres entre satealites
            If (VerifyMenu = True) Then
                ' With VerifyMenu every ancestor up to the root is gathered; otherwise only the
                ' direct parent is.
                If MenuInfo IsNot Nothing Then
                    Dim parentinfo As CLS_MenuInfo = MenuInfo
                    ' The walk ends at the first ancestor lookup whose Id is not positive.
                    Do While parentinfo.Id > 0
                        parentinfo = Menubal.GetEntityObject(parentinfo.ParentId)
                        If parentinfo.Id > 0 Then
                            ListParentInfo.Add(parentinfo)
                            ' MenuInfo.ProgramCode does not change inside the loop, so each
                            ' ancestor with a code overwrites the previous one and the topmost
                            ' such ancestor wins. For example, an item without a code, with parent
                            ' "A" and grandparent "B", gets "B".
                            If String.IsNullOrEmpty(MenuInfo.ProgramCode) AndAlso Not String.IsNullOrEmpty(parentinfo.ProgramCode) Then
                                ProgramCode = parentinfo.ProgramCode
                            End If
                        End If
                    Loop
                End If
                ' Reversed so the root is saved first and each new id can serve as the next
                ' parent's ParentId.
                ListParentInfo.Reverse()
            Else
                Dim ItemParent As CLS_MenuInfo = Menubal.GetEntityObject(MenuInfo.ParentId)
                If ItemParent IsNot Nothing AndAlso ItemParent.Id > 0 Then
                    ListParentInfo.Add(ItemParent)
                    If String.IsNullOrEmpty(MenuInfo.ProgramCode) AndAlso Not String.IsNullOrEmpty(ItemParent.ProgramCode) Then
                        ProgramCode = ItemParent.ProgramCode
                    End If
                End If
            End If

            ' An inherited program code that is not installed in the target stops the copy before
            ' anything is saved.
            If Not String.IsNullOrEmpty(ProgramCode) Then
                'verificar si en la libreria el programa existe 
                If VerifySatellite(ProgramCode, NewConfig99Info) = False Then
                    Return 0
                End If
            Else
                ' With no inherited code, the direct parent's program code is checked instead. An
                ' item with neither is copied without any check.
                If MenuInfo.ParentId > 0 Then
                    '' verificar si en la libraria existe el padre 
                    ''si la libreria no tiene el programcoe del hijo revisamos si existe el del padre
                    Dim ProgramCodeParent As String = Menubal.FindProgramCodeItem(MenuInfo.ParentId)
                    If Not String.IsNullOrEmpty(ProgramCodeParent) Then
                        If VerifySatellite(ProgramCodeParent, NewConfig99Info) = False Then
                            Return 0
                        End If
                    End If
                End If
            End If
            Dim ParentId As Integer = 0
            Dim ParentIdSave As Integer = 0
            ''Guardar los padres
            For Each ParentInfo As CLS_MenuInfo In ListParentInfo
                ' The chain is rebuilt with target ids, starting at 0 for the root. Every saved id
                ' also goes into ListMenuId for DeleteMenu.
                ParentInfo.ParentId = ParentId
                ParentIdSave = CreateOrUpdateMenuItem(ParentInfo, OldConfig99Info, NewConfig99Info, Overwrite)
                ''agregar el nuevo id  a la lista madre
                Me.MenusItemsUpdate(ParentIdSave)
                ParentId = ParentIdSave

            Next
            ' The code is computed from the source ParentId and Id, so this must run before
            ' ParentId is replaced on the next line.
            MenuInfo.Code = Me.GetCodeMenu(MenuInfo.ParentId, MenuInfo.Id, MenuInfo.ProgramCode)
            MenuInfo.ParentId = ParentId
            ' The item takes the inherited program code. When nothing was inherited, it keeps its
            ' own.
            If Not String.IsNullOrEmpty(ProgramCode) Then MenuInfo.ProgramCode = ProgramCode
            Dim Idsave As Integer = CreateOrUpdateMenuItem(MenuInfo, OldConfig99Info, NewConfig99Info, Overwrite)
            ''agregar el nuevo id  a la lista madre
            Me.MenusItemsUpdate(Idsave)
            Return Idsave
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.SaveMenu()>>{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Finds the item in the target by content, or saves it with its first menu option, whose
    ''' parameters are rewritten for the target project. Returns the target id.
    ''' </summary>
    Public Function CreateOrUpdateMenuItem(ByVal MenuInfo As CLS_MenuInfo, ByVal OldConfig99Info As CLS_Config99, ByVal NewConfig99Info As CLS_Config99, ByVal OverWrite As Boolean) As Integer
        If MenuInfo Is Nothing AndAlso MenuInfo.Id <= 0 Then
            Return 0
        End If
        '' busco si ya el Item existe en menu
        Dim Menubal As New CLS_MENU
        Menubal.ConnectionString = NewConfig99Info.EstuderConnectionString
        Dim Id As Integer = Menubal.GetEntityObject(MenuInfo)
        ' Without OverWrite, an item already in the target is returned untouched, and its option
        ' is not rewritten.
        If OverWrite = False AndAlso Id > 0 Then
            Return Id
        End If

        '' buscar el MenuOptionInfo padre busco las opciones de menu
        Dim MenuOptionBal As New CLS_MENU_FILE
        MenuOptionBal.ConnectionString = OldConfig99Info.EstuderConnectionString
        ' Options are read from the source with the source item id, which is why MenuInfo.Id is
        ' replaced only further down.
        Dim ListMenuOptionInfos As List(Of CLS_MenuOptionInfo) = MenuOptionBal.FindBy(New CLS_MenuOptionInfo With {.MenuId = MenuInfo.Id}, True)
        ''Busco las opciones de menu
        MenuOptionBal = New CLS_MENU_FILE
        MenuOptionBal.ConnectionString = NewConfig99Info.EstuderConnectionString
        Dim MenuOptionInfoOld As CLS_MenuOptionInfo = Nothing
        If MenuInfo.Id > 0 Then
            ' The existing target option's Id is kept so that option is updated, not duplicated.
            MenuOptionInfoOld = MenuOptionBal.GetMenuOption(Id)
        End If

        MenuInfo.Id = Id
        Dim MenuOption As CLS_MenuOptionInfo = Nothing
        ' Inactive items are saved without an option.
        If MenuInfo.IsActive Then
            Dim menuFileBal As New CLS_MENU_FILE With {.ConnectionString = NewConfig99Info.EstuderConnectionString}
            ''actualizamos la tabla de menuoption para tener el id del cobrador en var la tabla de menu
            If ListMenuOptionInfos IsNot Nothing AndAlso ListMenuOptionInfos.Count > 0 Then
                ' Only the first option of the source item is carried over.
                MenuOption = ListMenuOptionInfos(0)
                Dim indext As Integer = 0
                Dim indlast As Integer = 0
                Dim length As Integer = 0
                ''Busco reporte 
                If MenuOption.Parameters.Contains("nameReporte=") Then
                    ' "nameReporte=" is 12 characters long. The removal runs from the key through
                    ' the next "|", then the key is appended with the target ProjectCode. For
                    ' example, in "a|nameReporte=X|b|" the part "nameReporte=X|" is removed and
                    ' "nameReporte=<ProjectCode>|" is added at the end.
                    indext = MenuOption.Parameters.IndexOf("nameReporte=")
                    indlast = MenuOption.Parameters.IndexOf("|", indext + 12)
                    length = indlast + 1 - indext
                    MenuOption.Parameters = MenuOption.Parameters.Remove(indext, length)
                    MenuOption.Parameters &= "nameReporte=" & NewConfig99Info.ProjectCode & "|"
                ElseIf MenuOption.Parameters.Contains("path=") Then
                    ' The closing double quote is searched from 11 characters past the start of
                    ' "path=". Everything from the key through that quote is removed, and
                    ' "path=<ProjectCode>\" is appended.
                    indext = MenuOption.Parameters.IndexOf("path=")
                    indlast = MenuOption.Parameters.IndexOf(Chr(34), indext + 11)
                    length = indlast + 1 - indext
                    MenuOption.Parameters = MenuOption.Parameters.Remove(indext, length)
                    MenuOption.Parameters &= "path=" & NewConfig99Info.ProjectCode & "\"
                End If
                ' Id 0 makes the option an insert unless the target already had one.
                MenuOption.Id = 0
                If MenuOptionInfoOld IsNot Nothing Then
                    MenuOption.Id = MenuOptionInfoOld.Id
                End If
                ' LongDescription becomes the target id of the object the option points at, an
                ' Integer turned into text. This must run before GetParameters, which may copy it
                ' into Parameters.
                MenuOption.LongDescription = ReplaceMenuItemParameters(MenuOption, OldConfig99Info, NewConfig99Info, OverWrite)
                MenuOption.Parameters = GetParameters(MenuOption)
            End If
        End If
        ' SaveItem gets Nothing as the option when the item is inactive or the source had no
        ' options.
        Return Menubal.SaveItem(MenuInfo, MenuOption)
    End Function


#End Region

#Region "Remove Menu Item on library"

    ''' <summary>
    ''' Remueve los ItemMenu que no se encuentren en gvc
    ''' </summary>
    Public Sub RemoveMissingItemMenu(ByVal ListItems As List(Of Integer), ByVal NewConfig99Info As CLS_Config99)
        Try
            Dim MenuBal As New CLS_MENU
            MenuBal.ConnectionString = NewConfig99Info.EstuderConnectionString

            If ListItems Is Nothing OrElse ListItems.Count = 0 Then
                Exit Sub
            End If
            MenuBal.RemoveMissingItem(ListItems)

        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.RemoveMissingItemMenu()>>{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    '''  Funcion : Devuelve los parametros que debe tener el item de menu en la tabla de satelites
    ''' </summary>
    Public Function GetParameters(ByVal MenuOptionInfo As CLS_MenuOptionInfo) As String
        Try
            Dim bal As New CLS_OptionType
            Dim OptionTypeInfo = bal.GetEntityObject(MenuOptionInfo.ItemType)
            ' A1WD, COB, COB 4, D4WD and FORM keep the rewritten Parameters. Every other type
            ' stores the remapped id from LongDescription as its parameters.
            Select Case OptionTypeInfo.OptionType.Trim.ToUpper
                Case "A1WD", "COB", "COB 4", "D4WD", "FORM"
                    Return MenuOptionInfo.Parameters
                Case Else
                    Return MenuOptionInfo.LongDescription
            End Select
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.GetParameters()>>{0}", ex.Message))
        End Try
    End Function
#End Region

#Region "SaveRibbon"
    ''' <summary>
    ''' Copies one ribbon page, group or item, with its parents, into the target Estuder database.
    ''' Returns the target id, or 0 when the item is skipped.
    ''' </summary>
    Public Function SaveRibbon(ByVal OptionId As Integer, ByVal OldConfig99Info As CLS_Config99, ByVal NewConfig99Info As CLS_Config99, ByVal Overwrite As Boolean) As Integer
        Try


            ' The global Estuder connection is pointed at the source before
            ' CLS_RibbonConfiguration is created and read. It is not restored afterwards.
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.EstuderConnectionString = OldConfig99Info.EstuderConnectionString
            Dim ribtab As New CLS_RibbonConfiguration
            '' busco el item de ribbon
            Dim Ribboninfo As CLS_RibbonConfigurationInfo = ribtab.RibbonGetElementById(OptionId)
            If Ribboninfo Is Nothing Then
                Return 0
            End If
            ''busco si es una pagina 
            If Ribboninfo.ItemType = CLS_RibbonConfigurationInfo.eTypeItem.Pages Then
                '' busco el order con la libreria de chknet
                Ribboninfo.Order = OrderPage(Ribboninfo.Id)
                'busco si el programcode ya esta en las satelites si no continuo
                If Not String.IsNullOrEmpty(Ribboninfo.ProgramCode) Then
                    ' A page with a program code is saved alone, without parents. A page without
                    ' one falls through to the final Else and returns 0.
                    If Me.VerifySatellite(Ribboninfo.ProgramCode, NewConfig99Info) = False Then
                        Return 0
                    End If
                    Return RibbonAddPagesGroup(Ribboninfo, NewConfig99Info.EstuderConnectionString, Overwrite)
                End If
            End If
            '' Busco a nombre de quien esta es es para buscar el item padre en nuevas librerias
            Dim ListParentInfo As New List(Of CLS_RibbonConfigurationInfo)
            ' Parents are collected until a lookup gives Nothing, then reversed so the page is
            ' saved before its groups.
            Dim ParentInfo As CLS_RibbonConfigurationInfo = Ribboninfo
            ''busco los padres
            Do While ParentInfo IsNot Nothing
                ParentInfo = ribtab.RibbonGetElementById(ParentInfo.ParentId)
                If ParentInfo IsNot Nothing Then
                    ListParentInfo.Add(ParentInfo)
                    ' Ribboninfo.ProgramCode is filled on the first match, so here the nearest
                    ' ancestor with a code wins. SaveMenu takes the topmost one instead.
                    If String.IsNullOrEmpty(Ribboninfo.ProgramCode) OrElse String.IsNullOrWhiteSpace(Ribboninfo.ProgramCode) Then
                        If Not String.IsNullOrEmpty(ParentInfo.ProgramCode) AndAlso Not String.IsNullOrWhiteSpace(ParentInfo.ProgramCode) Then
                            Ribboninfo.ProgramCode = ParentInfo.ProgramCode
                        End If
                    End If
                End If
            Loop
            '' los padres los ponemos en el orden correcto
            ListParentInfo.Reverse()
            If Not String.IsNullOrEmpty(Ribboninfo.ProgramCode) Then
                If VerifySatellite(Ribboninfo.ProgramCode, NewConfig99Info) = False Then
                    Return 0
                End If
            Else
                Dim ProgramCode As String = String.Empty
                If Ribboninfo.ParentId > 0 Then
                    ProgramCode = ribtab.FindProgramCodeItem(Ribboninfo.ParentId)
                    If Not String.IsNullOrEmpty(ProgramCode) AndAlso Not String.IsNullOrWhiteSpace(ProgramCode) Then
                        If VerifySatellite(ProgramCode, NewConfig99Info) = False Then
                            Return 0
                        End If
                    End If
                End If
            End If

            Dim ParentId As Integer = 0
            Dim ParentIdSave As Integer = 0
            ''Agregar los padres
            For Each itemparent As CLS_RibbonConfigurationInfo In ListParentInfo
                ''busco el order
                If itemparent.ItemType = CLS_RibbonConfigurationInfo.eTypeItem.Pages Then
                    itemparent.Order = OrderPage(itemparent.Id)
                End If
                If itemparent.ItemType = CLS_RibbonConfigurationInfo.eTypeItem.Group Then
                    ' OrderGroup needs the source ParentId and Id, so it runs before ParentId is
                    ' replaced below.
                    itemparent.Order = OrderGroup(itemparent.ParentId, itemparent.Id)
                End If
                ' Each parent hangs from the target id of the one saved just before it, and the
                ' first gets 0.
                itemparent.ParentId = ParentId
                ParentIdSave = RibbonAddPagesGroup(itemparent, NewConfig99Info.EstuderConnectionString, Overwrite)
                ''Actualizamos la lista Madre con los item que se han actualizado
                Me.RibbonItemsUpdate(ParentIdSave)
                ParentId = ParentIdSave
            Next
            ''si el itemType es igual a 1 (grupo) se hace lo normal
            If Ribboninfo.ItemType = CLS_RibbonConfigurationInfo.eTypeItem.Group Then
                ''Busco el Orden al que debe estar el grupo
                Ribboninfo.Order = OrderGroup(Ribboninfo.ParentId, Ribboninfo.Id)
                ' The order above was computed from source ids; ParentId is replaced only now.
                Ribboninfo.ParentId = ParentId
                Dim Id As Integer = RibbonAddPagesGroup(Ribboninfo, NewConfig99Info.EstuderConnectionString, Overwrite)
                ''Actualizar la lista Madre con el Id del nuevo Item
                Me.RibbonItemsUpdate(Id)
                Return Id
                ''Si es un item 
            ElseIf Ribboninfo.ItemType = CLS_RibbonConfigurationInfo.eTypeItem.Item Then
                ' RibbonAddItem returns Object, hence the CType. The new id is then filed under
                ' the item's program code, own or inherited, for RemoveRibbonItems.
                Dim Id As Integer = CType(RibbonAddItem(Ribboninfo, ParentId, OldConfig99Info, NewConfig99Info, Overwrite), Integer)
                '' actualizar la lista madre que tiene los items computados
                SaveRibbonUpdateId(Id, Ribboninfo.ProgramCode)
                Me.RibbonItemsUpdate(Id)
                Return Id
            Else
                Return 0
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.SaveMenu()>>{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Funcion.- Busca el item Padre, si no lo encuentra lo agrega
    ''' </summary>
    ''' <remarks>Se le pasa la nueva informacion</remarks>
    Public Function RibbonAddPagesGroup(ByVal RibbonConfigurationInfo As CLS_RibbonConfigurationInfo, ByVal NewConnectionString As String, ByVal OverWrite As Boolean) As Integer
        Try
            ' Points the global Estuder connection at the target and leaves it there.
            PROCNASA.GLOBAL.CONFIG.EstuderConnectionString = NewConnectionString
            Dim RibTab As New CLS_RibbonConfiguration
            ' The lookup id is placed in the info, so SaveParents can update a match instead of
            ' adding one.
            RibbonConfigurationInfo.Id = RibTab.RibbonGetElementId(RibbonConfigurationInfo)
            If OverWrite Then
                Return RibTab.SaveParents(RibbonConfigurationInfo)
            Else
                ' Without OverWrite, pages are added by Description and ProgramCode, and groups by
                ' parent, order, Description and ProgramCode.
                If RibbonConfigurationInfo.ItemType = CLS_RibbonConfigurationInfo.eTypeItem.Pages Then
                    Return RibTab.RibbonAddPage(RibbonConfigurationInfo.Descripcion, RibbonConfigurationInfo.ProgramCode)
                End If
                Return RibTab.RibbonAddGroup(RibbonConfigurationInfo.ParentId, RibbonConfigurationInfo.Order, RibbonConfigurationInfo.Descripcion, RibbonConfigurationInfo.ProgramCode)
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.RibbonAddPagesGroup()>>{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Funcion.- agrega un item al Ribbon
    ''' </summary>
    ''' <remarks><ver>Version Inicial</ver></remarks>
    ''' <remarks><ver>Version sin paquete CDATA</ver></remarks>
    Public Function RibbonAddItem(ByVal RibbonConfigurationInfo As CLS_RibbonConfigurationInfo, ByVal ParentId As Integer, ByVal OldConfig99Info As CLS_Config99, ByVal NewConfig99Info As CLS_Config99, ByVal OverWrite As Boolean)
        Try
            ''grabar el nuevo item
            ''Establece la conecxion a Estudr DB
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.EstuderConnectionString = OldConfig99Info.EstuderConnectionString

            Dim RibTab As New CLS_RibbonConfiguration
            ''Actualziamos el orde de los items 
            RibbonConfigurationInfo.Order = OrderGroup(RibbonConfigurationInfo.ParentId, RibbonConfigurationInfo.Id)

            ' The order was read above with the source ParentId and Id. From here on the global
            ' connection is the target, and both ids are replaced.
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.EstuderConnectionString = NewConfig99Info.EstuderConnectionString
            RibTab = New CLS_RibbonConfiguration
            RibbonConfigurationInfo.ParentId = ParentId
            RibbonConfigurationInfo.Id = RibTab.RibbonGetElementId(RibbonConfigurationInfo)

            ''asigno el id para asignarlo a ribbon 
            Dim MenuOptionId = CType(SaveMenu(RibbonConfigurationInfo.MenuOptionId, OldConfig99Info, NewConfig99Info, False, True), Integer)
            ' The item's menu option is copied first, with its ancestors (OverWrite False,
            ' VerifyMenu True), so the ribbon item stores a target menu id. It stores 0 when
            ' SaveMenu skipped the option.
            RibbonConfigurationInfo.MenuOptionId = MenuOptionId

            If OverWrite Then
                Return RibTab.SaveChild(RibbonConfigurationInfo)
            Else
                Dim id As Integer = RibTab.RibbonGetElementId(RibbonConfigurationInfo)
                If id > 0 Then
                    Return id
                Else
                    Return RibTab.InsertChild(RibbonConfigurationInfo)
                End If
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.RibbonAddItem()>>{0}", ex.Message))
        End Try
    End Function

#Region "Remove Ribbon Items on Library"
    Public Sub RemoveMissingItems(ByVal ListItems As List(Of Integer), ByVal NewConfig99Info As CLS_Config99)
        Try
            PROCNASA.GLOBAL.CONFIG.EstuderConnectionString = NewConfig99Info.EstuderConnectionString

            Dim RibTab As New CLS_RibbonConfiguration
            ' A missing or empty list removes nothing.
            If ListItems Is Nothing OrElse ListItems.Count = 0 Then
                Exit Sub
            End If
            RibTab.RibbonRemoveItems(ListItems)

        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.RemoveMissingItemMenu()>>{0}", ex.Message))
        End Try

    End Sub
#End Region

#End Region
#End Region
#Region "functions for get Orders tha needs add in the new library"
    ''' <summary>
    ''' Gives the 1-based position of GroupId among Ribbon rows with the same ParentId, sorted by
    ''' Order. For example, siblings with Order 5, 2 and 9 put the one with 9 at position 3. Returns
    ''' 0 when Ribbon is empty or the id is absent; the absent case uses the Integer default return.
    ''' </summary>
    Public Function OrderGroup(ByVal ParentId As Integer, ByVal GroupId As Integer) As Integer
        Try
            If Ribbon Is Nothing OrElse Ribbon.Rows.Count <= 0 Then
                Return 0
            End If
            Dim ListRows As DataRow() = Ribbon.Select(String.Format("ParentId='{0}'", ParentId), "Order")
            If ListRows IsNot Nothing AndAlso ListRows.Length > 0 Then
                For i As Integer = 0 To ListRows.Length - 1
                    If ListRows(i)("Id") = GroupId Then
                        Return i + 1
                    End If
                Next
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.OrderGroup()>>Function que devuelve el Orden del grupo tiene el error {0}", ex.Message))
        End Try

    End Function
    ''' <summary>
    ''' obtiene la lista de pages ordena
    ''' </summary>
    ''' <remarks>Solo se usa para validacion</remarks>
    Function OrderPage() As List(Of String)
        Try
            If Ribbon Is Nothing OrElse Ribbon.Rows.Count <= 0 Then
                Return Nothing
            End If
            Dim tableSort As DataTable
            ''PAGINAS QUE YA ESTAN ORDENADAS 
            If Ribbon.Select("Order > 0").Count > 0 Then
                ' CopyToDataTable throws on an empty sequence, hence the count check before each
                ' call.
                tableSort = (From p In Ribbon.Select("Order > 0") Order By p("Order")).CopyToDataTable
            Else : tableSort = New DataTable
            End If
            ''No ordemados 
            Dim NoSortTable As DataTable
            If Ribbon.Select("Order = 0").Count > 0 Then
                NoSortTable = (Ribbon.Select("Order = 0")).CopyToDataTable
            Else : NoSortTable = New DataTable
            End If
            ' Rows with Order above 0 come first, in Order; rows with Order 0 follow in table
            ' order. Negative Order values are left out. Merge into the empty DataTable also
            ' brings the schema.
            tableSort.Merge(NoSortTable)
            Dim list As New List(Of String)
            If tableSort IsNot Nothing AndAlso tableSort.Rows.Count > 0 Then
                For Each dr As DataRow In tableSort.Rows
                    list.Add(dr("Description"))
                Next
            End If
            Return list
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.OrderPage()>>Function que devuelve el Orden de las Paginas tiene el error{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' obtiene el orden de una pagina
    ''' </summary>
    ''' <param name="PageId">Id de la pagina que se desea verificar</param>
    ''' <returns>orden de la pagina</returns>
    Public Function OrderPage(ByVal PageId As Integer) As Integer
        Try
            If Ribbon IsNot Nothing AndAlso Ribbon.Rows.Count > 0 Then
                Dim tableSort As DataTable
                ''PAGINAS QUE YA ESTAN ORDENADAS 
                If Ribbon.Select("Order > 0").Count > 0 Then
                    tableSort = (From p In Ribbon.Select("Order > 0") Order By p("Order")).CopyToDataTable
                Else : tableSort = New DataTable
                End If
                ''No ordemados 
                Dim NoSortTable As DataTable
                If Ribbon.Select("Order = 0").Count > 0 Then
                    NoSortTable = (Ribbon.Select("Order = 0")).CopyToDataTable
                Else : NoSortTable = New DataTable
                End If
                tableSort.Merge(NoSortTable)
                If tableSort IsNot Nothing AndAlso tableSort.Rows.Count > 0 Then
                    For i As Integer = 0 To tableSort.Rows.Count - 1
                        ' The position counts every row in Ribbon. For example, rows with Order 3,
                        ' 1 and 0 put the Order-0 row third.
                        If tableSort.Rows(i)("Id") = PageId Then
                            Return i + 1
                        End If
                    Next
                End If
            End If
            Return 0
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.OrderPage()>>Function que devuelve el Orden de las Paginas tiene el error{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Devuelve el Codigo que han construido las libreria de chknet
    ''' </summary>
    Public Function GetCodeMenu(ByVal ParentId As Integer, ByVal IdItem As Integer, ByVal ProgramCode As String) As String
        Try

            ' Codes are rebuilt from the Menus snapshot, among the siblings under the source
            ' ParentId, sorted by Code. Menus must be set before any SaveMenu call, or Select runs
            ' on Nothing.
            Dim LisOptionMenu As DataRow() = Menus.Select(String.Format("ParentId='{0}'", ParentId), "Code")
            Dim DicLastCodes As New Dictionary(Of Integer, String)
            Dim lastCode As Object = Nothing
            ' Only the last character of each sibling code is tested, so this is just an ASCII
            ' letter check. Every Code must be non-empty, or Substring gets a start of -1 and
            ' throws.
            Dim MyRegex As New Regex("[a-zA-Z]+\z")
            'recorremos todos los item con el padre para dar el codigo correcto
            For Each item As DataRow In LisOptionMenu
                Dim ultcarac As String = item("Code").ToString.Substring(item("Code").ToString.Length - 1, 1)
                ''individual
                If MyRegex.IsMatch(ultcarac) Then

                    If lastCode IsNot Nothing AndAlso Not IsDBNull(lastCode) AndAlso CStr(lastCode).Length > 0 Then
                        ''si existe 1 pasamos al codigo alfanumerico siguiente    ejemplo 1-1a  a el siguiente 1-1b 
                        Dim carray() As Char = CStr(lastCode).ToCharArray
                        ' The last character moves up by one character code with no carry. "1-1"
                        ' becomes "1-2", but "1-9" becomes "1-:".
                        carray.SetValue(Chr(Asc(CStr(lastCode)(CStr(lastCode).Length - 1)) + 1), carray.Length - 1)
                        lastCode = New String(carray)      '' nuevo valor del codigo
                        If Not DicLastCodes.Keys.Contains(item("Id")) Then
                            DicLastCodes.Add(item("Id"), lastCode)
                        End If
                    Else : ''es el valor inicial
                        ' The first letter-ending sibling starts the sequence. A root item starts
                        ' at "1" and a child at the parent's code plus "-1". If the parent row is
                        ' missing or its Code is empty, lastCode stays Nothing and that sibling is
                        ' stored with no code.
                        If ParentId = 0 Then
                            lastCode = "1"
                        Else
                            'Cadena de padres
                            Dim ParentCode As Object
                            Dim ParetList As DataRow() = Menus.Select(String.Format("Id='{0}'", ParentId))
                            ParentCode = Nothing
                            If ParetList IsNot Nothing AndAlso ParetList.Count > 0 Then
                                ParentCode = ParetList(0)("Code")
                            End If

                            If ParentCode IsNot Nothing AndAlso Not IsDBNull(ParentCode) AndAlso CStr(ParentCode).Length > 0 Then
                                lastCode = String.Format("{0}-1", ParentCode)
                            End If
                        End If
                    End If
                    If Not DicLastCodes.Keys.Contains(item("Id")) Then
                        DicLastCodes.Add(item("Id"), lastCode)
                    End If
                End If
            Next
            'buscamos los que no terminan en letra
            For Each item As DataRow In LisOptionMenu
                ' Siblings whose codes end in a digit are numbered after all the letter-ending
                ' ones, continuing from the last code handed out. For example, under parent "2",
                ' siblings sorted as "2-1a", "2-1b", "2-3" get "2-1", "2-2" and "2-3".
                Dim ult1 As String = item("Code").ToString.Substring(item("Code").ToString.Length - 1, 1)
                If Not MyRegex.IsMatch(ult1) Then
                    ' When no sibling code ends in a letter, lastCode is still Nothing here, and
                    ' the first of these siblings starts the sequence as above.
                    If lastCode IsNot Nothing AndAlso Not IsDBNull(lastCode) AndAlso CStr(lastCode).Length > 0 Then
                        ''si existe 1 pasamos al codigo alfanumerico siguiente    ejemplo 1-1a  a el siguiente 1-1b 
                        Dim carray() As Char = CStr(lastCode).ToCharArray
                        carray.SetValue(Chr(Asc(CStr(lastCode)(CStr(lastCode).Length - 1)) + 1), carray.Length - 1)
                        lastCode = New String(carray)      '' nuevo valor del codigo
                        If Not DicLastCodes.Keys.Contains(item("Id")) Then
                            DicLastCodes.Add(item("Id"), lastCode)
                        End If
                    Else
                        lastCode = If(ParentId = 0, "1", String.Format("{0}-1", Menus.Select(String.Format("Id='{0}'", ParentId))(0)("Code")))
                        DicLastCodes.Add(item("Id"), lastCode)
                    End If
                End If
            Next
            ' IdItem must be one of the siblings selected above. The exception from a miss is
            ' wrapped with this method's name.
            Return DicLastCodes(IdItem)
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.GetCodeMenu()>>Function que generra el codigo del item del menu tiene el error{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' LongDescription holds the source object id. Integer.Parse throws on anything else, except
    ''' for A1WD and FORM, which fall back to a procedure name or a clave. Types not listed give 0.
    ''' Only DPA, AR, WD and A1WD pass OverWrite through.
    ''' </summary>
    Private Function ReplaceMenuItemParameters(ByVal MenuOptionInfo As CLS_MenuOptionInfo, ByVal OldConfig99Info As CLS_Config99, ByVal NewConfig99Info As CLS_Config99, ByVal OverWrite As Boolean) As Integer
        Try


            Dim bal As New CLS_OptionType
            Dim OptionTypeInfo = bal.GetEntityObject(MenuOptionInfo.ItemType)

            Select Case OptionTypeInfo.OptionType.Trim.ToUpper
                Case "OPL"
                    Return ReplaceMenuItemBaseW5(Integer.Parse(MenuOptionInfo.LongDescription), OldConfig99Info.SystemConnectionString, NewConfig99Info.SystemConnectionString, False)
                Case "OP5"
                    Return ReplaceMenuItemsubSet(CStr(Integer.Parse(MenuOptionInfo.LongDescription)), OldConfig99Info.SystemConnectionString, NewConfig99Info.SystemConnectionString, False)
                Case "DPA"
                    Return GetOrCreateDefaultSubset(Integer.Parse(MenuOptionInfo.LongDescription), OldConfig99Info.SystemConnectionString, NewConfig99Info.SystemConnectionString, OverWrite)
                Case "AR"
                    Return ReplaceMenuItemReporte(Integer.Parse(MenuOptionInfo.LongDescription), OldConfig99Info.SystemConnectionString, NewConfig99Info.SystemConnectionString, OverWrite)
                Case "WD"
                    Return CInt(ReplaceMenuItemOLAPCube(Integer.Parse(MenuOptionInfo.LongDescription), OldConfig99Info.SystemConnectionString, NewConfig99Info.SystemConnectionString, OverWrite))
                Case "A1WD"
                    If Not String.IsNullOrEmpty(MenuOptionInfo.LongDescription) AndAlso IsNumeric(MenuOptionInfo.LongDescription) Then
                        Return GetOrCreateProcedure(Integer.Parse(MenuOptionInfo.LongDescription), OldConfig99Info.SystemConnectionString, NewConfig99Info.SystemConnectionString, OverWrite)
                    Else : Return GetOrCreateProcedure(MenuOptionInfo.ShortDescription, OldConfig99Info.SystemConnectionString, NewConfig99Info.SystemConnectionString, OverWrite)
                    End If
                Case "FORM"
                    If Not String.IsNullOrEmpty(MenuOptionInfo.LongDescription) AndAlso IsNumeric(MenuOptionInfo.LongDescription) Then
                        Return CInt(ReplaceMenuItemOpalteFixed(Integer.Parse(MenuOptionInfo.LongDescription), OldConfig99Info.SystemConnectionString, NewConfig99Info.SystemConnectionString, False))
                    Else : Return CInt(ReplaceMenuItemOpalteVariable(MenuOptionInfo.FileFullPath, OldConfig99Info.SystemConnectionString, NewConfig99Info.SystemConnectionString, False))
                    End If
                Case "CICLO"
                    Return GetOrCreateCicloFirmas(Integer.Parse(MenuOptionInfo.LongDescription), OldConfig99Info.SystemConnectionString, NewConfig99Info.SystemConnectionString, False)
                Case "TASK"
                    ' Task lists live in the Estuder database, so this is the only branch given
                    ' Estuder connections instead of System ones.
                    Return CInt(GetOrCreateTaskList(Integer.Parse(MenuOptionInfo.LongDescription), OldConfig99Info.EstuderConnectionString, NewConfig99Info.EstuderConnectionString, False))

                Case Else
                    Return 0
            End Select

        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.ReplaceMenuItemParameters()>>{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Sobrecarga.- copia el objeto segun su tipo de opcion
    ''' </summary>
    ''' <param name="ItemType">tipo de opcion</param>
    ''' <param name="Id">id del objeto que se copia</param>
    ''' <param name="OldConnectionString">Catcena de conexion vieja</param>
    ''' <param name="NewConnectionString">Cadena de conexcion nueva </param>
    ''' <param name="OverWrite">indica si sobreescribolos libros 
    ''' Verdadero sobreescribe 
    ''' Falso verifica su existencia</param>
    ''' <returns>Id del objeto en la nueva libreria</returns>
    ''' <remarks>toma Item type para hacer switch</remarks>
    Private Function ReplaceMenuItemParameters(ByVal ItemType As Integer, ByVal Id As Integer, ByVal OldConnectionString As String, ByVal NewConnectionString As String, ByVal OverWrite As Boolean) As Integer
        ' This overload is used where only an option type id and an object id are known, as for
        ' subset sources. Unlike the other overload, FORM always overwrites and TASK honours
        ' OverWrite.
        Try

            Dim bal As New CLS_OptionType
            Dim OptionTypeInfo = bal.GetEntityObject(ItemType)

            Select Case OptionTypeInfo.OptionType.Trim.ToUpper
                Case "OPL"
                    Return ReplaceMenuItemBaseW5(Id, OldConnectionString, NewConnectionString, False)
                Case "OP5"
                    Return ReplaceMenuItemsubSet(CStr(Id), OldConnectionString, NewConnectionString, False)
                Case "DPA"
                    Return GetOrCreateDefaultSubset(Id, OldConnectionString, NewConnectionString, OverWrite)
                Case "AR"
                    Return ReplaceMenuItemReporte(Id, OldConnectionString, NewConnectionString, OverWrite)
                Case "WD"
                    Return CInt(ReplaceMenuItemOLAPCube(Id, OldConnectionString, NewConnectionString, OverWrite))
                Case "A1WD"
                    Return GetOrCreateProcedure(Id, OldConnectionString, NewConnectionString, False)
                Case "FORM"
                    Return CInt(ReplaceMenuItemOpalteFixed(Id, OldConnectionString, NewConnectionString, True))
                Case "CICLO"
                    Return GetOrCreateCicloFirmas(Id, OldConnectionString, NewConnectionString, False)
                Case "TASK"
                    Return CInt(GetOrCreateTaskList(Id, OldConnectionString, NewConnectionString, OverWrite))
                Case Else
                    Return 0
            End Select

        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.ReplaceMenuItemParameters()>>{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Returns Object. When Id is not positive the function falls through and returns Nothing,
    ''' which the callers' CInt turns into 0.
    ''' </summary>
    Private Function ReplaceMenuItemOpalteFixed(ByVal Id As Integer, ByVal OldConnectionString As String, ByVal NewConnectionString As String, ByVal OverWrite As Boolean)
        Try
            If Id > 0 Then
                Dim bal As New CLS_IntegradorConfigBAL With {.ConnectionString = OldConnectionString}
                Dim Info As CLS_IntegradorConfigInfo = bal.GetEntityObject(Id)
                If Info IsNot Nothing Then
                    '' El libro id parece no estar cambiando pero es porque estamos modificando la conexion a system
                    bal = New CLS_IntegradorConfigBAL With {.ConnectionString = NewConnectionString}
                    ' The target config is matched by Clave.
                    Dim IdOpalteOld As Integer = bal.GetId(Info.Clave)

                    ' The book is copied into the target before the OverWrite decision, so it is
                    ' copied even when the existing config is returned.
                    Info.BookId = ReplaceMenuItemBaseW5(Info.BookId, OldConnectionString, NewConnectionString, False)
                    If OverWrite = False AndAlso IdOpalteOld > 0 Then
                        Return IdOpalteOld
                    ElseIf OverWrite AndAlso IdOpalteOld > 0 Then
                        Info.Id = IdOpalteOld
                        Return bal.Save(Info)
                    Else : Info.Id = 0
                        ' Id 0 makes Save insert a new config.
                        Return bal.Save(Info)
                    End If
                Else : Throw New Exception(String.Format(" Problemas en Copiador al buscar el Opalte en old DB con el Id {0}", Id))
                End If
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.ReplaceMenuItemOpalte()>>{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Same as the fixed variant, but the source is found by clave. An empty clave returns Nothing.
    ''' </summary>
    Private Function ReplaceMenuItemOpalteVariable(ByVal Clave As String, ByVal OldConnectionString As String, ByVal NewConnectionString As String, ByVal OverWrite As Boolean)
        Try
            If Not String.IsNullOrEmpty(Clave) Then

                Dim bal As New CLS_IntegradorConfigBAL With {.ConnectionString = OldConnectionString}
                Dim Info As CLS_IntegradorConfigInfo = bal.GetEntityObject(Clave)

                If Info IsNot Nothing Then
                    bal = New CLS_IntegradorConfigBAL With {.ConnectionString = NewConnectionString}
                    Dim IdOpalteOld As Integer = bal.GetId(Info.Clave)

                    Info.BookId = ReplaceMenuItemBaseW5(Info.BookId, OldConnectionString, NewConnectionString, False)
                    If OverWrite = False AndAlso IdOpalteOld > 0 Then
                        Return IdOpalteOld
                    ElseIf OverWrite AndAlso IdOpalteOld > 0 Then
                        Info.Id = IdOpalteOld
                        Return bal.Save(Info)
                    Else : Info.Id = 0
                        Return bal.Save(Info)
                    End If
                Else : Throw New Exception(String.Format(" Problemas en Copiador al buscar el Opalte en old DB con el Id {0}", Clave))
                End If
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.ReplaceMenuItemOpalte()>>{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    '''   inicio la migracnio de las tablas OLAPCube
    ''' </summary>
    Private Function ReplaceMenuItemOLAPCube(ByVal Id As Integer, ByVal OldConnectionString As String, ByVal NewConnectionString As String, ByVal OverWrite As Boolean)
        ' Cubes are matched by Name. Without OverWrite an existing cube is returned. Otherwise its
        ' source report is copied first, and the cube is saved under the target id, or inserted
        ' when that id is 0.
        Try
            'buscar ese cubo en system 
            Dim cub As New CLS_OLAPCube With {.ConnectionString = OldConnectionString}
            Dim cubConfiginfo As CLS_OLAPCubeInfo = cub.GetEntityObject(Id, True)

            ''verificar que no existien estos Cubos en las db nuevas 
            cub = New CLS_OLAPCube With {.ConnectionString = NewConnectionString}
            Dim Idcubeadd As Integer = cub.GetId(cubConfiginfo.Name)
            If OverWrite = False AndAlso Idcubeadd > 0 Then
                Return Idcubeadd
            Else
                cubConfiginfo.Id = Idcubeadd
                cubConfiginfo.ReportSourceId = ReplaceMenuItemReporte(cubConfiginfo.ReportSourceId, OldConnectionString, NewConnectionString, False)
                Return cub.Save(cubConfiginfo)
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.ReplaceMenuItemOLAPCube()>>{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Copies a book by name into the target and returns its target id. An Id that is not positive
    ''' gives 0. A book or structure missing in the source throws.
    ''' </summary>
    Private Function ReplaceMenuItemBaseW5(ByVal Id As Integer, ByVal OldConnectionString As String, ByVal NewConnectionString As String, ByVal OverWrite As Boolean) As Integer
        Try
            ''funcion para cambiar los libros de chk a la nomenclaturas OLAP  

            If Id <= 0 Then
                Return 0
            End If

            'Busco el libro en la libreria vieja
            Dim bk As New CLS_Book With {.ConnectionString = OldConnectionString}
            Dim info As CLS_BookInfo = bk.GetBook(Id)
            If info Is Nothing OrElse info.Id <= 0 Then
                Throw New Exception(String.Format("No se encontro el libro con el Id {0}", Id))
            End If

            ' busca el viejo libro
            Dim tem As New CLS_Template(info.Id)
            If tem Is Nothing OrElse tem.Id <= 0 Then
                Throw New Exception(String.Format("No se encontro el la estructura del libro con el Id {0}", info.Id))
            End If

            ''verificar que no existien estos libros en la libreria nueva
            bk = New CLS_Book With {.ConnectionString = NewConnectionString}
            Dim bokid = bk.GetId(info.Name)
            If OverWrite = False AndAlso bokid > 0 Then
                Return bokid
            Else
                info.Id = bokid
                'busco el tamplate
                tem.Id = 0
                ' The source structure goes in with Id 0. When the target already has a template
                ' for this book, info takes that template id.
                Dim ctem As New CLS_Template(bokid)
                If ctem IsNot Nothing AndAlso ctem.Id > 0 Then
                    info.TemplateId = ctem.Id
                End If
                Dim structChanged As Boolean

                Return bk.VerifyBookStruct(info, tem, structChanged)
            End If

        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.ReplaceMenuItemBaseW5()>>{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Name overload: the same steps, with the book found by name in both libraries.
    ''' </summary>
    Private Function ReplaceMenuItemBaseW5(ByVal Name As String, ByVal OldConnectionString As String, ByVal NewConnectionString As String, ByVal OverWrite As Boolean) As Integer
        Try
            ''funcion para cambiar los libros de chk a la nomenclaturas OLAP  

            If String.IsNullOrEmpty(Name) Then
                Return 0
            End If
            Dim bk1 As New CLS_Book With {.ConnectionString = OldConnectionString}
            Dim info As CLS_BookInfo = bk1.GetBook(Name)
            If info Is Nothing OrElse info.Id <= 0 Then
                Throw New Exception(String.Format("No se encontro el libro con el Id {0}", Name))
            End If
            ' busca el viejo libro
            Dim tem As New CLS_Template(info.Id)
            If tem Is Nothing OrElse tem.Id <= 0 Then
                Throw New Exception(String.Format("No se encontro el la estructura del libro con el Id {0}", info.Id))
            End If
            ''verificar que no existien estos libros en la libreria nueva
            bk1 = New CLS_Book With {.ConnectionString = NewConnectionString}
            Dim bokid = bk1.GetId(Name)
            If OverWrite = False AndAlso bokid > 0 Then
                Return bokid
            Else
                info.Id = bokid
                'busco el tamplate
                tem.Id = 0
                Dim ctem As New CLS_Template(bokid)
                If ctem IsNot Nothing AndAlso ctem.Id > 0 Then
                    info.TemplateId = ctem.Id
                End If
                Dim structChanged As Boolean
                Return bk1.VerifyBookStruct(info, tem, structChanged)
            End If


        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.ReplaceMenuItemBaseW5()>>{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Copies a view by Description into the target. Id arrives as text, and CDbl throws when it is
    ''' not numeric.
    ''' </summary>
    Private Function ReplaceMenuItemsubSet(ByVal Id As String, ByVal Config99InfoOldSystem As String, ByVal NewConnectionString As String, ByVal OverWrite As Boolean) As Integer
        Try
            If CDbl(Id) <= 0 Then
                Return 0
            End If

            ''configuro la cadena de os title del programa
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString = Config99InfoOldSystem

            ''Buscamos en system el titulo viejo
            Dim header As New CLS_View(CInt(Id)) With {.ConnectionString = Config99InfoOldSystem}
            ' The global System connection was set to the source first. The parent view is built
            ' before the header check, from whatever ParentTemplate the header holds.
            Dim viejoParent As New CLS_View(header.ParentTemplate) With {.ConnectionString = Config99InfoOldSystem}
            If header Is Nothing OrElse header.Id <= 0 Then
                Throw New Exception(String.Format(" Problemas en Copiador al buscar el Titulo con el Id {0}", Id))
            End If
            '' actualizando el libro del titulo
            header.BookId = ReplaceMenuItemBaseW5(header.BookId, Config99InfoOldSystem, NewConnectionString, False)

            'Buscamos el titulo con el nombre nuevo 
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString = NewConnectionString
            ' The global System connection is now the target and stays so after this method
            ' returns.
            Dim viewbal As New CLS_View With {.ConnectionString = NewConnectionString}
            Dim parentViewId = viewbal.GetId(viejoParent.Description)
            Dim viewId = viewbal.GetId(header.Description)
            ' Without OverWrite an existing view is returned before its parent link is touched.
            If OverWrite = False AndAlso viewId > 0 Then
                Return viewId
            End If
            header.Id = viewId
            ' The parent link is remapped by the parent's Description. If the target lacks that
            ' parent, it is saved there first.
            If header.ParentTemplate > 0 Then
                If parentViewId > 0 Then
                    header.ParentTemplate = parentViewId
                Else
                    viejoParent.Id = 0
                    viejoParent.ConnectionString = NewConnectionString
                    viejoParent.BookId = ReplaceMenuItemBaseW5(viejoParent.BookId, Config99InfoOldSystem, NewConnectionString, False)
                    viejoParent.Save()
                    header.ParentTemplate = viewbal.GetId(viejoParent.Description)
                End If
            End If
            ' Saved through the target connection. Returns header.Id as it stands after Save.
            header.ConnectionString = NewConnectionString
            header.Save()
            Return header.Id

        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.ReplaceMenuItemsubSet()>>{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Funcion.- Inserta o busca si existe el objeto ReportSourec en la nueva libreria
    ''' </summary>
    ''' <param name="Id">Id del reporte que se busca</param>
    ''' <param name="OldConnectionString">Cadena de conexion Vieja</param>
    ''' <param name="NewConnectionString">Cadena de conexion nueva</param>
    ''' <param name="OverWrite">
    ''' 1.- si es igual 0 Se actualizan los datos siempre. 
    ''' 2.- Si es igual a 1 Los datos se insertan solamente si no existen.
    ''' </param>
    ''' <returns>Id del reporte</returns>
    Private Function ReplaceMenuItemReporte(ByVal Id As Integer, ByVal OldConnectionString As String, ByVal NewConnectionString As String, ByVal OverWrite As Boolean) As Integer
        Try
            If Id <= 0 Then
                Return 0
            End If

            ' Reports are matched by Name. The variables' help windows are copied with the same
            ' OverWrite, and the SQL gets its book tables renamed before Save.
            Dim rp As New CLS_ReportBAL With {.ConnectionString = OldConnectionString}
            Dim sourceReport As CLS_ReportInfo = rp.GetReport(Id)
            If sourceReport Is Nothing OrElse sourceReport.Id <= 0 Then
                Throw New Exception(String.Format(" Problemas en Copiador al buscar el Reporte con el Id {0}", Id))
            End If


            ''Buscamos un reporte con el nombre nuevo 
            Dim report As Object = New CLS_ReportBAL With {.ConnectionString = NewConnectionString}
            ' report is declared Object, so GetId, ConnectionString and Save are bound at run
            ' time.
            Dim NewId As Integer = report.GetId(sourceReport.Name)
            If OverWrite = False AndAlso NewId > 0 Then
                Return NewId
            Else

                ''actualizamos las variables 
                Dim VarQuestions As List(Of CLS_ReportQuestionInfo) = rp.GetReportVariables(sourceReport.Id)
                If VarQuestions IsNot Nothing AndAlso VarQuestions.Count > 0 Then
                    For Each variable As CLS_ReportQuestionInfo In VarQuestions
                        If variable.HelpId > 0 Then
                            variable.HelpId = GetOrCreateHelp(variable.HelpId, OldConnectionString, NewConnectionString, OverWrite)
                        End If
                    Next
                End If

                sourceReport.Id = NewId
                ' GetReportString returns the SQL upper-cased.
                sourceReport.SQLStatement = GetReportString(sourceReport.SQLStatement, OldConnectionString, NewConnectionString, True)
                report.ConnectionString = NewConnectionString
                Return report.Save(sourceReport, VarQuestions)

            End If
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.ReplaceMenuItemReporte()>>{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Funcion.- Devuelve el Id del Cilo que se copio al Grabar la Opcion de Menu Ciclo Correspondiente
    ''' </summary>
    ''' <param name="Id">Parametro es el Id del ciclo que se va a Grabar</param>
    ''' <param name="OldConnectionString">Cadena de conexion vieja</param>
    ''' <param name="NewConnectionString">Cadena de conexion nueva</param>
    ''' <param name="OverWrite">
    ''' 1.- si es igual 0 Se actualizan los datos siempre. 
    ''' 2.- Si es igual a 1 Los datos se insertan solamente si no existen.
    ''' </param>
    Public Function GetOrCreateCicloFirmas(ByVal Id As Integer, ByVal OldConnectionString As String, ByVal NewConnectionString As String, ByVal OverWrite As Boolean) As Integer
        ' A signature cycle is matched by Clave, and an existing one is returned whatever
        ' OverWrite says.
        Try
            If Id <= 0 Then
                Return 0
            End If


            'busco los items en la libreria a migrar
            Dim bal As New CLS_CicloDeFirmasBAL With {.ConnectionString = OldConnectionString}

            Dim ConfiguInfo = bal.GetEntityObject(Id)

            ''buscar la libreria de system el evento
            bal = New CLS_CicloDeFirmasBAL With {.ConnectionString = NewConnectionString}
            Dim existingInfo As CLS_CicloDeFirmasInfo = bal.GetEntityObject(ConfiguInfo.Clave)


            '' insertamos el libro
            If existingInfo IsNot Nothing AndAlso existingInfo.Id > 0 Then
                Return existingInfo.Id
            Else
                ConfiguInfo.Id = 0
                ' Both reports are copied with OverWrite False, so existing target reports are
                ' reused.
                ConfiguInfo.ReporteDevolucion = ReplaceMenuItemReporte(ConfiguInfo.ReporteDevolucion, OldConnectionString, NewConnectionString, False)
                ConfiguInfo.ReporteLotes = ReplaceMenuItemReporte(ConfiguInfo.ReporteLotes, OldConnectionString, NewConnectionString, False)
                Return bal.Save(ConfiguInfo)
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.GetOrCreateCicloFirmas()>>Function que Graba el cilo de Firmas tiene el error{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Funcion.- devuelve el Id cuando se ha grabado la informacio dela ventana de Ayuda
    ''' </summary>
    Public Function GetOrCreateHelp(ByVal Id As Integer, ByVal OldConnectionString As String, ByVal NewConnectionString As String, ByVal OverWrite As Boolean) As Integer
        Try

            If Id <= 0 Then
                Return 0
            End If

            'Busco el Id helps en SQL
            Dim Keybal As New CLS_HELP With {.ConnectionString = OldConnectionString}

            Dim SqlTab As CLS_TabEstInfo = Keybal.GetHelp(Id)

            If SqlTab Is Nothing OrElse SqlTab.Id <= 0 Then
                Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.GetOrCreateHelp()>> No se encontro el Id {0}", Id))
            End If


            ''buscar la libreria el Help descripcion 
            Keybal = New CLS_HELP With {.ConnectionString = NewConnectionString}
            ' Help windows are matched by Description.
            Dim Idsql As Integer = Keybal.GetHelpId(SqlTab.Description)
            If OverWrite = False AndAlso Idsql > 0 Then
                Return Idsql
            Else
                SqlTab.Id = Idsql
                'buscar el nombre del libro parq buscarlo 
                Dim bal As New CLS_Book With {.ConnectionString = OldConnectionString}
                Dim NameTable As String

                ' Table names like HEADER12 or DETAIL12 carry the source book id. The book name is
                ' read from the source and turned into the target's table name of the same kind, so
                ' HEADER12 becomes the target header table of book 12's name. Other names go
                ' through GetHeaderTableName with no connection string.
                If SqlTab.TableName.ToUpper.Contains("HEADER") Or SqlTab.TableName.ToUpper.Contains("DETAIL") Then
                    NameTable = bal.GetBookName(Convert.ToInt32(SqlTab.TableName.ToUpper.Replace("HEADER", String.Empty).Replace("DETAIL", String.Empty)))
                Else : NameTable = GetHeaderTableName(SqlTab.TableName)
                End If

                If Not String.IsNullOrEmpty(NameTable) Then
                    SqlTab.TableName = If(SqlTab.TableName.ToUpper.Contains("DETAIL"), GetDetailtableName(NameTable, NewConnectionString), GetHeaderTableName(NameTable, NewConnectionString))
                End If


                ''Actualizamos el por si existe 
                SqlTab.FilterId = GetOrCreateFilter(SqlTab.FilterId, OldConnectionString, NewConnectionString, True)
                ' The filter is copied with OverWrite True before the help is saved.
                Keybal.Save(SqlTab)
                ' SqlTab.Id is returned as it stands after Save; Save's own result is not used.
                Return SqlTab.Id
            End If


        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.GetOrCreateHelp()>>{0} ", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Funcion.- Devuelve el Id del Procedimiento que se creo o ya existe en la Libreria
    ''' </summary>
    ''' <param name="Id">Id Del procedimiento</param>
    Public Function GetOrCreateProcedure(ByVal Id As Integer, ByVal OldConnectionString As String, ByVal NewConnectionString As String, ByVal OverWrite As Boolean) As Integer
        ' Procedures are matched by Code. With OverWrite, or when absent, the procedure is saved,
        ' and each parameter is re-pointed to the saved id and copied.
        Try
            If Id <= 0 Then
                Return 0
            End If


            'busco los items en la libreria a migrar
            Dim bal As New CLS_ProceduresDbBAL With {.ConnectionString = OldConnectionString}

            Dim ConfiguInfo = bal.GetEntityObjects(Id)
            ' Parameters are read from the source before bal is switched to the target.
            Dim ParametesInfo As List(Of CLS_ProgramParametersInfo) = (New CLS_ProgramParametersBAL With {.ConnectionString = OldConnectionString}).GetEntityObjectsList(ConfiguInfo.Id)

            ''buscar la libreria de system el evento
            bal = New CLS_ProceduresDbBAL With {.ConnectionString = NewConnectionString}
            Dim existingInfo As CLS_ProceduresDbInfo = bal.GetEntityObjects(ConfiguInfo.Code)

            Dim ProgramId As Integer = 0

            If existingInfo IsNot Nothing AndAlso ConfiguInfo.Id > 0 Then
                ProgramId = existingInfo.Id
            End If

            '' insertamos el libro
            If OverWrite = False AndAlso existingInfo IsNot Nothing AndAlso existingInfo.Id > 0 Then
                Return existingInfo.Id
            Else
                ConfiguInfo.Id = ProgramId
                ''actualizar el Id de la libreria nueva 
                ProgramId = bal.Save(ConfiguInfo)

                '' actualizar los parametros del programa
                Dim programbal As New CLS_ProgramParametersBAL
                programbal.ConnectionString = OldConnectionString
                If ParametesInfo IsNot Nothing AndAlso ParametesInfo.Count > 0 Then
                    For Each param As CLS_ProgramParametersInfo In ParametesInfo
                        ' ProcedureId must hold the target id before the parameter is looked up by
                        ' name within that procedure.
                        param.ProcedureId = ProgramId
                        param.Id = GetOrCreateParametesProcedure(param, OldConnectionString, NewConnectionString, True)
                    Next
                End If

                Return ProgramId

            End If

        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.ReplaceMenuItemProcedure.()>> Error al salvar el Procedimiento{0}", ex.Message))

        End Try
    End Function
    ''' <summary>
    ''' Same as the Id overload, with the source procedure found by name.
    ''' </summary>
    Public Function GetOrCreateProcedure(ByVal Name As String, ByVal OldConnectionString As String, ByVal NewConnectionString As String, ByVal OverWrite As Boolean) As Integer
        Try
            'busco los items en la libreria a migrar
            Dim bal As New CLS_ProceduresDbBAL With {.ConnectionString = OldConnectionString}
            'Procedure nuevo
            Dim ConfiguInfo As CLS_ProceduresDbInfo = bal.GetEntityObjectsByName(Name)
            'Parameto del procediento
            Dim ParametesInfo As List(Of CLS_ProgramParametersInfo) = (New CLS_ProgramParametersBAL With {.ConnectionString = OldConnectionString}).GetEntityObjectsList(ConfiguInfo.Id)

            ''buscar la libreria de system el evento
            bal = New CLS_ProceduresDbBAL With {.ConnectionString = NewConnectionString}
            Dim existingInfo As CLS_ProceduresDbInfo = bal.GetEntityObjects(ConfiguInfo.Code)

            Dim ProgramId As Integer = 0

            If existingInfo IsNot Nothing AndAlso ConfiguInfo.Id > 0 Then
                ProgramId = existingInfo.Id
            End If

            ''insertamos el libro
            If OverWrite = False AndAlso existingInfo IsNot Nothing AndAlso existingInfo.Id > 0 Then
                Return existingInfo.Id
            Else
                ConfiguInfo.Id = ProgramId
                '' actualizar el Id de la libreria nueva 
                ProgramId = bal.Save(ConfiguInfo)

                '' actualizar los parametros del programa
                If ParametesInfo IsNot Nothing AndAlso ParametesInfo.Count > 0 Then
                    For Each param As CLS_ProgramParametersInfo In ParametesInfo
                        param.ProcedureId = ProgramId
                        '' actualizar el Id de la libreria nueva 
                        param.Id = GetOrCreateParametesProcedure(param, OldConnectionString, NewConnectionString, True)
                    Next
                End If
                Return ProgramId
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.ReplaceMenuItemProcedure.()>> Error al salvar el Procedimiento{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Funcion.-Guarda los Parametros del Procedimiento
    ''' </summary>
    ''' <param name="ProgramParametersInfo">Objeto de Parametros del proceso</param>
    ''' <param name="NewConnectionString">Parametro que en donde se Grabara Su Informacion</param>
    Public Function GetOrCreateParametesProcedure(ByVal ProgramParametersInfo As CLS_ProgramParametersInfo, ByVal OldConnectionString As String, ByVal NewConnectionString As String, ByVal OverWrite As Boolean) As Integer
        Try

            ''buscar la libreria del procedimiento 
            Dim bal As New CLS_ProgramParametersBAL With {.ConnectionString = NewConnectionString}


            ' Parameters are matched by Name within ProcedureId, which must already be a target
            ' id. Id is reset to 0 so a miss inserts.
            Dim existingInfo As CLS_ProgramParametersInfo = bal.GetEntityObjects(ProgramParametersInfo.Name, ProgramParametersInfo.ProcedureId)
            ProgramParametersInfo.Id = 0
            If existingInfo IsNot Nothing AndAlso existingInfo.Id > 0 Then
                ProgramParametersInfo.Id = existingInfo.Id
            End If

            ''insertamos el libro
            If OverWrite = False AndAlso existingInfo IsNot Nothing AndAlso existingInfo.Id > 0 Then
                Return existingInfo.Id
            Else


                '' verificar si el helo no es 0
                If ProgramParametersInfo.IdHelp > 0 Then
                    ' The help window is copied with OverWrite True.
                    ProgramParametersInfo.IdHelp = GetOrCreateHelp(ProgramParametersInfo.IdHelp, OldConnectionString, NewConnectionString, True)
                End If

                Return bal.Save(ProgramParametersInfo)

            End If
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.GetOrCreateParametesProcedure.()>> Error al salvar el parametro del proceso{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Funcion.- Devuelve el Id del subset que se copio o que ya existe en la nueva libreria
    ''' </summary>
    ''' <param name="Id">Id del subset que se va a copiar</param>
    ''' <param name="OldConnectionString">Cadena de conexion vieja</param>
    ''' <param name="NewConnectionString">Cadena de conexion nueva</param>
    ''' <returns>Id del subset en la nueva libreria</returns>
    Public Function GetOrCreateDefaultSubset(ByVal Id As Integer, ByVal OldConnectionString As String, ByVal NewConnectionString As String, ByVal OverWrite As Boolean) As Integer
        ' Subsets are matched by Code, and an existing one is returned whatever OverWrite says.
        ' Otherwise the filter, email template and sources are remapped, and the subset is
        ' inserted with Id 0.
        Try
            If Id <= 0 Then
                Return 0
            End If

            'busco el subset en la libreria a migrar
            Dim OldSubSet As Object = New InternalBooks.CLS_SubSet With {.ConnectionString = OldConnectionString}
            ' OldSubSet and NewSubSet are Object, so their calls are bound at run time.
            Dim SubsetInfo As CLS_SubsetInfo = OldSubSet.GetSubSetConfiguration(Id)

            ''buscar el subset en la libreria nueva
            Dim NewSubSet As Object = New InternalBooks.CLS_SubSet With {.ConnectionString = NewConnectionString}
            Dim SubsetFound As Object = NewSubSet.GetSubSetConfiguration(SubsetInfo.Code)
            If SubsetFound IsNot Nothing AndAlso SubsetFound.Id > 0 Then
                Return SubsetFound.Id
            End If

            ' The global System connection is set to the source before the source names are read.
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString = OldConnectionString
            Dim SourceName As String = OldSubSet.GetSourceName(SubsetInfo.SourceType, SubsetInfo.SourceId)
            Dim SourceNameDetail As String = OldSubSet.GetSourceNameDetail(SubsetInfo.SourceTypeDetail, SubsetInfo.SourceIdDetail)

            ''actualizamos el filtro
            If SubsetInfo.FilterId > 0 Then
                SubsetInfo.FilterId = GetOrCreateFilter(SubsetInfo.FilterId, OldConnectionString, NewConnectionString, False)
            End If

            ''actualizamos el template de correo
            If SubsetInfo.EmailTemplate > 0 Then
                Dim OldTemplate As CLS_EmailTemplateInfo = (New CLS_EmailTemplate With {.ConnectionString = OldConnectionString}).GetEmailTemplate(SubsetInfo.EmailTemplate)
                Dim TemplateBal As New CLS_EmailTemplate With {.ConnectionString = NewConnectionString}
                ' Email templates are matched by Name and inserted when missing.
                Dim NewTemplate As CLS_EmailTemplateInfo = TemplateBal.GetEmailTemplate(OldTemplate.Name)
                If NewTemplate IsNot Nothing AndAlso NewTemplate.Id > 0 Then
                    SubsetInfo.EmailTemplate = NewTemplate.Id
                Else
                    OldTemplate.Id = 0
                    SubsetInfo.EmailTemplate = TemplateBal.Save(OldTemplate)
                End If
            End If

            ''buscamos el origen en la libreria nueva
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString = NewConnectionString
            Dim SourceId As Integer = NewSubSet.GetSourceId_BySourceTypeSourceName(SubsetInfo.SourceType, SourceName)
            ' A source absent from the target is copied by treating SourceType as an option type
            ' id.
            If SourceId <= 0 Then
                SourceId = ReplaceMenuItemParameters(CInt(SubsetInfo.SourceType), SubsetInfo.SourceId, OldConnectionString, NewConnectionString, False)
            End If
            SubsetInfo.SourceId = SourceId

            If SubsetInfo.SourceDetail Then
                Dim SourceIdDetail As Integer = NewSubSet.GetSourceIdDetail(SubsetInfo.SourceTypeDetail, SourceNameDetail)
                If SourceIdDetail <= 0 Then
                    SourceIdDetail = ReplaceMenuItemParameters(CInt(SubsetInfo.SourceTypeDetail), SubsetInfo.SourceIdDetail, OldConnectionString, NewConnectionString, False)
                End If
                SubsetInfo.SourceIdDetail = SourceIdDetail
            End If

            SubsetInfo.Id = 0
            Return NewSubSet.Save(SubsetInfo)
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.GetOrCreateDefaultSubset()>>{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Funcion.- Obtiene el Id de un Filtro e inserta en la Libreria Nueva o busca su Id en la nueva libreria
    ''' </summary>
    ''' <param name="Id">Id Que se va a sincronizar</param>
    ''' <param name="OldConnectionString">Parametro donde se encuenra la informacion original</param>
    ''' <param name="NewConnectionString">Paramero donde se grabara la informacion</param>
    ''' <param name="OverWrite">
    ''' 1.- si es igual 0 Se actualizan los datos siempre 
    ''' 2.- Si es igual a 1 Los datos se insertan solamente si no existen.</param>
    ''' <returns>Retorna el Id del Fltro en la nueva Libreria</returns>
    Public Function GetOrCreateFilter(ByVal Id As Integer, ByVal OldConnectionString As String, ByVal NewConnectionString As String, ByVal OverWrite As Boolean) As Integer
        ' Each use of CLS_TemplateFilters comes right after the global System connection is set to
        ' the library it should act on. Filters are matched by FilterDescription.
        Try
            If Id <= 0 Then
                Return 0
            End If


            'Busco el Id del filtro en SQL
            PROCNASA.GLOBAL.CONFIG.SystemConnectionString = OldConnectionString
            Dim FiltrosSql As New CLS_TemplateFilters
            FiltrosSql = New CLS_TemplateFilters(Id)

            If FiltrosSql Is Nothing OrElse FiltrosSql.FilterId <= 0 Then
                Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.GetOrCreateFilter()>> No exixte su Id en SQL {0}", Id))
            End If

            'Busco el Id del filtro en la libreria nueva
            PROCNASA.GLOBAL.CONFIG.SystemConnectionString = NewConnectionString
            Dim Idsql As Integer = CLS_TemplateFilters.GetFilterId(FiltrosSql.FilterDescription)

            If OverWrite = False AndAlso Idsql > 0 Then
                Return Idsql
            Else
                'Actualizo el template Id
                FiltrosSql.TemplateId = ReplaceMenuItemsubSet(CStr(FiltrosSql.TemplateId), OldConnectionString, NewConnectionString, False)
                ' The filter's template view is copied first.
                FiltrosSql.FilterId = Idsql
                ' ReplaceMenuItemsubSet moves the global System connection too, so it is set to
                ' the target again before Save.
                PROCNASA.GLOBAL.CONFIG.SystemConnectionString = NewConnectionString
                FiltrosSql.Save()

                ' Returns the id the filter was saved under in the target.
                Return FiltrosSql.objFilter.FilterId
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.GetOrCreateFilter()>>{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Funcion.-Inserta/busca la informacion de un tastlist con el Id suministrado 
    ''' </summary>
    ''' <param name="Id">Parametro Conteine el Taskid que se va actualizar</param>
    ''' <param name="OldConnectionString">Parametro donde se encuentra la informacio original</param>
    ''' <param name="NewConnectionString">Parametro donde se encontrara la informacion actualizada</param>
    ''' <param name="OverWrite">Parametro 
    ''' 1.- si es igual a 0 Se actualizan los datos siempre
    ''' 2.- Si es igual a 1 los datos se Isertan solamente si no existen.</param>
    Public Function GetOrCreateTaskList(ByVal Id As Integer, ByVal OldConnectionString As String, ByVal NewConnectionString As String, ByVal OverWrite As Boolean)
        ' Task lists are matched by Name in the Estuder database. Returns Object, and callers
        ' apply CInt. The global Estuder connection is left on the target.
        Try

            'Busco el Id de la tasklist en la Estudiar db
            PROCNASA.GLOBAL.CONFIG.EstuderConnectionString = OldConnectionString
            Dim TasItemlist As New Estuder.BusinessLayer.CLS_TaskList(Id)

            If TasItemlist Is Nothing OrElse TasItemlist.Id <= 0 Then
                Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.GetOrCreateTaskList()>> No exixte su Id en SQL {0}", Id))
            End If


            'Busco el Id del TaskListName en la libreria nueva
            PROCNASA.GLOBAL.CONFIG.EstuderConnectionString = NewConnectionString
            Dim Idtask As Integer = TasItemlist.GetTaskListId(TasItemlist.Name)
            If OverWrite = False AndAlso Idtask > 0 Then
                Return Idtask
            Else
                Dim ItemTask As New Estuder.BusinessLayer.CLS_TaskList
                ' The target's id for the same Name is set before SaveTaskList.
                TasItemlist.Id = ItemTask.GetTaskListId(TasItemlist.Name)

                PROCNASA.GLOBAL.gUsuario = PROCNASA.GLOBAL.gUsuario
                TasItemlist.SaveTaskList()
                Return TasItemlist.Id
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.ReplaceMenuItemAsstList()>> {0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Funcion.- Reemplaza en el SQL los nombres de los Libros para su nueva instancia
    ''' </summary>
    Public Function GetReportString(ByVal SQL As String, ByVal OldConnectionString As String, ByVal NewConnectionString As String, ByVal CheckBook As Boolean) As String
        ' Finds every HEADER<n> and DETAIL<n> token, copies book n by name into the target, and
        ' replaces the token with the target table name. The whole SQL comes back upper-cased,
        ' string literals included. Empty SQL gives Nothing.
        Try
            If String.IsNullOrEmpty(SQL) Then
                Return Nothing
            End If

            Dim dic As New Dictionary(Of String, String)
            Dim index As Integer = 1
            Dim startIndex As Integer = 0
            Dim sFindBook As String
            Dim book As New CLS_Book With {.ConnectionString = OldConnectionString}
            ' A token ends only at CR, LF or a space; any other character stays in it. For
            ' example, "HEADER12," keeps its comma, fails to parse and is left alone.
            Dim separators As Char() = New Char() {Chr(13), Chr(10), " "c, " "c}
            ''Reemplazo todos los libros 
            While index > 0
                index = SQL.ToUpper.IndexOf("HEADER", startIndex)
                If index > 0 Then
                    ' With no separator after it, the token runs to the end of the SQL.
                    Dim tokenEnd As Integer = SQL.ToUpper.IndexOfAny(separators, index)
                    If tokenEnd < 0 Then
                        tokenEnd = SQL.Length
                    End If
                    sFindBook = SQL.ToUpper.Substring(index, tokenEnd - index)
                    Dim idbook As Integer = 0
                    ' Tokens whose remainder is not a positive integer are skipped, as "HEADERX"
                    ' is. Example: "FROM HEADER12 H" yields token HEADER12 and source book 12.
                    Integer.TryParse(sFindBook.Replace("HEADER", String.Empty), idbook)
                    If Not String.IsNullOrEmpty(sFindBook) AndAlso idbook > 0 AndAlso Not dic.ContainsKey(sFindBook) Then
                        Dim name As String = book.GetBookName(Convert.ToInt32(sFindBook.Replace("HEADER", String.Empty)))
                        dic.Add(sFindBook, name)
                    End If
                    ' The search resumes after the token, so the loop always moves forward and
                    ' ends when IndexOf finds nothing more.
                    startIndex = tokenEnd
                End If
            End While

            index = 1
            startIndex = 0
            ' Same scan for DETAIL tokens, from the start of the SQL again.
            While index > 0
                index = SQL.ToUpper.IndexOf("DETAIL", startIndex)
                If index > 0 Then
                    Dim tokenEnd As Integer = SQL.ToUpper.IndexOfAny(separators, index)
                    If tokenEnd < 0 Then
                        tokenEnd = SQL.Length
                    End If
                    sFindBook = SQL.ToUpper.Substring(index, tokenEnd - index)

                    Dim idbook As Integer = 0
                    Integer.TryParse(sFindBook.Replace("DETAIL", String.Empty), idbook)
                    If Not String.IsNullOrEmpty(sFindBook) AndAlso idbook > 0 AndAlso Not dic.ContainsKey(sFindBook) Then
                        Dim name As String = book.GetBookName(Convert.ToInt32(sFindBook.Replace("DETAIL", String.Empty)))
                        dic.Add(sFindBook, name)
                    End If
                    startIndex = tokenEnd
                End If
            End While
            book = New CLS_Book With {.ConnectionString = NewConnectionString}
            For Each bk As String In dic.Keys
                ''actualizamos el libro en la libreria nueva
                Me.ReplaceMenuItemBaseW5(dic(bk), OldConnectionString, NewConnectionString, False)
                ' The book was copied by name just above, so the target table name exists when it
                ' is asked for.
                ' A token is replaced only where no digit follows, so HEADER1 leaves HEADER12 alone.
                If bk.Contains("HEADER") Then
                    SQL = Regex.Replace(SQL.ToUpper, bk & "(?!\d)", CStr(GetHeaderTableName(dic(bk), NewConnectionString)))
                Else : SQL = Regex.Replace(SQL.ToUpper, bk & "(?!\d)", CStr(GetDetailtableName(dic(bk), NewConnectionString)))
                End If
            Next
            Return SQL.ToUpper

        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.GetReportString()>>funcion que Extrae los Nombres de los TitleProgram null{0}", ex.Message))
        End Try
    End Function
#End Region

#Region "Actualizar"
    ''' <summary>
    ''' Records a saved id once. Nothing in this class clears these lists, so they accumulate across
    ''' every call on the instance.
    ''' </summary>
    Public Sub MenusItemsUpdate(ByVal ItemId As Integer)
        Try
            If Not ListMenuId.Contains(ItemId) Then
                ListMenuId.Add(ItemId)
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.MenuItemsUpdate()>>{0}", ex.Message))
        End Try
    End Sub
    Public Sub RibbonItemsUpdate(ByVal ItemId As Integer)
        Try
            If Not ListRibbonId.Contains(ItemId) Then
                ListRibbonId.Add(ItemId)
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.MenuItemsUpdate()>>{0}", ex.Message))
        End Try
    End Sub
#Region "Funciones quitar items copiados en el backup"
    Public Sub DeleteRibbon(ByVal NewConfig99Info As CLS_Config99)
        Try
            PROCNASA.GLOBAL.CONFIG.EstuderConnectionString = NewConfig99Info.EstuderConnectionString
            Dim RibTab As New CLS_RibbonConfiguration
            ' Passes every ribbon id saved by this instance. Unlike RemoveMissingItems, an empty
            ' list is passed on.
            RibTab.RibbonRemoveItems(Me.ListRibbonId)
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.DeleteRibbon()>>{0}", ex.Message))
        End Try
    End Sub

    Public Sub DeleteMenu(ByVal NewConfig99Info As CLS_Config99)
        Try
            PROCNASA.GLOBAL.CONFIG.EstuderConnectionString = NewConfig99Info.EstuderConnectionString
            Dim MenuBal As New CLS_MENU
            MenuBal.RemoveMissingItem(Me.ListMenuId)
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.DeleteRibbon()>>{0}", ex.Message))
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Files target ids by program code, without duplicates. An empty code is filed under "0".
    ''' RemoveMenuItems then works per code.
    ''' </summary>
    Public Sub SaveMenuUpdateId(ByVal ItemId As Integer, ByVal ProgramCode As String)
        Try
            If String.IsNullOrEmpty(ProgramCode) Then
                ProgramCode = CType(0, String)
            End If

            If MenuParentId.ContainsKey(ProgramCode) Then
                If MenuParentId(ProgramCode).FindAll(Function(x) x = ItemId).Count <= 0 Then
                    MenuParentId(ProgramCode).Add(ItemId)
                End If
            Else
                Dim list As New List(Of Integer)
                list.Add(ItemId)
                MenuParentId.Add(ProgramCode, list)
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.MenuItemUpdate()>>{0}", ex.Message))
        End Try
    End Sub

    Public Sub SaveRibbonUpdateId(ByVal ItemId As Integer, ByVal Programcode As String)
        Try
            If String.IsNullOrEmpty(Programcode) Then
                Programcode = CType(0, String)
            End If
            If RibbonParentId.ContainsKey(Programcode) Then
                If RibbonParentId(Programcode).FindAll(Function(x) x = ItemId).Count <= 0 Then
                    RibbonParentId(Programcode).Add(ItemId)
                End If
            Else
                Dim list As New List(Of Integer)
                list.Add(ItemId)
                RibbonParentId.Add(Programcode, list)
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.RibbonItemUpdate()>>{0}", ex.Message))
        End Try
    End Sub

    Public Sub RemoveMenuItems(ByVal NewConfig99Info As CLS_Config99)
        Try


            Dim MenuBal As New CLS_MENU With {.ConnectionString = NewConfig99Info.EstuderConnectionString}
            '' si no tiene items no hay que quitar nada
            If Not MenuParentId Is Nothing AndAlso MenuParentId.Count <> 0 Then
                For Each programCode As String In MenuParentId.Keys
                    MenuBal.RemoveMissingItem(programCode, MenuParentId(programCode))
                Next
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.RemoveMissingItemMenu()>>{0}", ex.Message))
        End Try
    End Sub

    Public Sub RemoveRibbonItems(ByVal NewConfig99Info As CLS_Config99)
        Try


            PROCNASA.GLOBAL.CONFIG.EstuderConnectionString = NewConfig99Info.EstuderConnectionString
            Dim RibTab As New CLS_RibbonConfiguration
            If Not RibbonParentId Is Nothing AndAlso RibbonParentId.Count <> 0 Then
                For Each programCode As String In RibbonParentId.Keys
                    RibTab.RibbonRemoveItems(programCode, RibbonParentId(programCode))
                Next

                ' Empty pages and groups are cleaned up only when some ids were recorded.
                RibTab.RibbonRemoveEmtyPagesAndGroups()
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.RemoveMissingItemMenu()>>{0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Funcion.- Verifica que en la nueva libreria tenga el programa que se busca
    ''' </summary>
    ''' <param name="ProgramCode">Nombre del programa que vamos a buscar</param>
    ''' <param name="NewConnectionString">Cadena de conexion nueva</param>
    ''' <returns>Devuelve verdadero si lo encuentra</returns>
    Public Function VerifySatellite(ByVal ProgramCode As String, ByVal NewConnectionString As CLS_Config99) As Boolean
        ' True when ProgramCode is among the target's satellites, compared trimmed and
        ' case-insensitively, or when the target menu already uses it. ProgramCode must not be
        ' Nothing.
        Try
            ''busco si la cadena esta en los satelites 
            Dim bal As New CLS_SatelliteBAL With {.ConnectionString = NewConnectionString.SystemConnectionString}
            Dim list As List(Of CLS_SatelliteInfo) = bal.GetSatellites

            If list IsNot Nothing AndAlso list.Count > 0 AndAlso list.FindAll(Function(e As CLS_SatelliteInfo) e.ProgramCode.ToUpper.Trim = ProgramCode.ToUpper.Trim).Count > 0 Then
                Return True
            End If

            ''buscar si el satelite se encuentra es el menu de la libreria instalada 
            Dim MenuBal As New CLS_MENU With {.ConnectionString = NewConnectionString.EstuderConnectionString}
            If MenuBal.ExistProgramCode(ProgramCode) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("LORVAVEX.BEOPAL5.eBOOK.BusinessLayer.CLS_ChkLibrary_BAL.VerifySatellite()>> Function que Valida si el Satelite pertenece a la libreria> {0}", ex.Message))

        End Try
    End Function
#End Region
#End Region

End Class
End Namespace
