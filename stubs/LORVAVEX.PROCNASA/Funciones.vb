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

    ''' <summary>The text of the value's Description attribute; its name when it has none.</summary>
    Public Function GetEnumDescription(Value As [Enum]) As String
        Dim field As Reflection.FieldInfo = Value.GetType.GetField(Value.ToString)
        Dim description = If(field Is Nothing, Nothing, CType(Attribute.GetCustomAttribute(field, GetType(ComponentModel.DescriptionAttribute)), ComponentModel.DescriptionAttribute))
        Return If(description Is Nothing, Value.ToString, description.Description)
    End Function

End Module
