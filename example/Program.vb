Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.InternalBooks
Imports Estuder = LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects

''' <summary>
''' The library's example: usage "Example.exe database-file". It configures the library on the file,
''' signs in a user, installs or updates the internal books, saves a document and writes the activity log.
''' </summary>
Module Program

    ''' <summary>
    ''' Main expects one argument, the database path, and exits with 2 when it gets any other count
    ''' or 0 when it finishes. A missing file is first built by running Database\Schema.sql from the
    ''' program folder. All three global connection strings are then pointed at that one file. They
    ''' must be set before any data class below is used, because those classes fall back on these
    ''' globals whenever no connection string of their own is set. The run then goes in a fixed
    ''' order: ensure and sign in the admin user, verify the internal books, save one agenda
    ''' document, log the run and print the newest log rows.
    ''' </summary>
    Function Main(args As String()) As Integer
        If args.Length <> 1 Then
            Console.WriteLine("usage: Example <database-file>")
            Return 2
        End If
        Dim connectionString = "Data Source=" & args(0)
        ' The schema script runs only when the file is absent; an existing file is used as it is,
        ' whatever tables it holds.
        If Not File.Exists(args(0)) Then
            SqlHelper.ExecuteNonQuery(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Database", "Schema.sql")), connectionString)
            Console.WriteLine("Created {0} from the schema", args(0))
        End If
        [GLOBAL].CONFIG.SystemConnectionString = connectionString
        [GLOBAL].CONFIG.EstuderConnectionString = connectionString
        [GLOBAL].CONFIG.CONN_STRING_BOOK = connectionString

        ' The admin user is created only when the login lookup returns Nothing, so repeated runs
        ' reuse one user; the second lookup reads the stored row back for gUsuario.
        If CLS_USUARIO.GetUsuaurioByLogin_("admin") Is Nothing Then Call New CLS_User().Save(New CLS_UserInfo With {.Initials = "ADM", .Login = "admin", .Name = "Administrador"})
        [GLOBAL].gUsuario = CLS_USUARIO.GetUsuaurioByLogin_("admin")
        Console.WriteLine("Signed in as {0} (user {1})", [GLOBAL].gUsuario.Login, [GLOBAL].gUsuario.ID)

        Dim verification As New CLS_InternalBook_StructVerification
        verification.ExecuteBookVerification()
        ' This prints the Message of the first row of ProgressTable, so it needs the verification
        ' to leave at least one row there.
        Console.WriteLine("Internal books installed or updated; last step: {0}", verification.ProgressTable.Rows(0)("Message"))
        Console.WriteLine("  activity types: {0}", String.Join(", ", New CLS_ScheduleActivityTypes().GetSimpleHelpTable().Rows.Cast(Of DataRow).Select(Function(r) r("Name"))))
        Console.WriteLine("  default agenda configuration: {0}", New CLS_ScheduleConfigBAL().GetOrInstallDefaultSchedule())

        ' The new row goes into the document's dtEnc table and is stored only when Save runs;
        ' Save's return value is what gets printed as the document.
        Dim agenda As New CLS_Book_Document(New CLS_Book().GetBook(CLS_AgendaSistemaBAL.m_BookName))
        Dim activity = agenda.dtEnc.NewRow
        activity("Asunto") = "Revisión mensual"
        activity("TipoActividad") = "Reunion"
        activity("FechaInicio") = Today.AddHours(10)
        agenda.dtEnc.Rows.Add(activity)
        Console.WriteLine("Saved document {0} in book {1}", agenda.Save(), CLS_AgendaSistemaBAL.m_BookName)

        Call New Estuder.CLS_Bitacora().PushBitacora([GLOBAL].gUsuario, CLS_BitacoraInfo.eType.Agregar, "Ejemplo: libros internos instalados y documento guardado")
        Console.WriteLine("Activity log:")
        ' TOP 3 with ORDER BY ID DESC lists the three newest log rows, newest first, so the entry
        ' pushed just above is among them.
        For Each entry As DataRow In SqlHelper.ExecuteDatatable("SELECT TOP 3 ID, UsrNameBita, Message FROM Bitacora ORDER BY ID DESC", connectionString).Rows
            Console.WriteLine("  {0} {1}: {2}", entry("ID"), entry("UsrNameBita"), entry("Message"))
        Next
        Return 0
    End Function

End Module
