Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

''' <summary>
''' The library's example: usage "Example.exe database-file".
''' </summary>
Module Program

    Function Main(args As String()) As Integer
        If args.Length <> 1 Then
            Console.WriteLine("usage: Example <database-file>")
            Return 2
        End If
        Dim connectionString = "Data Source=" & args(0)
        If Not File.Exists(args(0)) Then
            SqlHelper.ExecuteNonQuery(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Database", "Schema.sql")), connectionString)
            Console.WriteLine("Created {0} from the schema", args(0))
        End If
        [GLOBAL].CONFIG.SystemConnectionString = connectionString
        [GLOBAL].CONFIG.EstuderConnectionString = connectionString
        [GLOBAL].CONFIG.CONN_STRING_BOOK = connectionString

        Console.WriteLine("Layout of book {0}:", CLS_RH_HIST_ACADEMICO.getBookName())
        Dim layout = CLS_RH_HIST_ACADEMICO.GetTemplateFieldStruct()
        For Each f As CLS_Template_Fields In layout
            Console.WriteLine("  {0,-12} {1,-12} type {2,-8} at ({3},{4}) tab {5} mandatory {6}", f.FieldName, f.Description, f.FieldType, f.Coord_X, f.Coord_Y, f.TabIndex, f.isMandatory)
        Next

        Const TemplateId As Integer = 1
        If CLS_Template_Field_Collection.getTemplateFields(TemplateId).Count = 0 Then
            For Each f As CLS_Template_Fields In layout
                Call New CLS_DOC_GRL01 With {.Cve_Doc = TemplateId, .Tipo_Sec = f.SectionType, .Nombre = f.FieldName, .Dato_Gen = f.Description, .Idx_Tab = f.TabIndex, .Tipo_Campo = f.FieldType, .Longitud = f.Length, .Obligatorio = f.isMandatory}.Insert(connectionString)
            Next
        End If
        Console.WriteLine("Fields of template {0} read back:", TemplateId)
        For Each f As CLS_Template_Fields In CLS_Template_Field_Collection.getTemplateFields(TemplateId)
            Console.WriteLine("  {0,-12} section {1} tab {2} length {3}", f.FieldName, f.SectionType, f.TabIndex, f.Length)
        Next
        Return 0
    End Function

End Module
