' Stand-in for the vendor framework's general helpers (LORVAVEX.PROCNASA.Funciones).
Public Module Funciones

    ''' <summary>The folder path with its trailing separator.</summary>
    Public Function mod_path_(Path As String) As String
        If Path.EndsWith("\") OrElse Path.EndsWith("/") Then Return Path
        Return Path & IO.Path.DirectorySeparatorChar
    End Function

    ''' <summary>The text with each single quote doubled, to stand inside a quoted literal.</summary>
    Public Function sqlEscape(Value As String) As String
        Return If(Value, String.Empty).Replace("'", "''")
    End Function

End Module
