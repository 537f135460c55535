Namespace CHK_NET.EntityObjects

    ''' <summary>
    ''' Connection data of a database server, with the program and section it belongs to.
    ''' </summary>
    Public Class CLS_DatabaseConnectionInfo

        Public Enum eDatabaseType
            SQLServer
        End Enum

        Public Property Server As String
        Public Property UserName As String
        Public Property Password As String
        Public Property DatabaseType As eDatabaseType
        Public Property ProgramName As String
        Public Property ProgramSectionName As String
    End Class

End Namespace
