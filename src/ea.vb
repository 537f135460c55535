''' <summary>
''' Strings the library hides from a reader. Nothing here decodes them: aox returns a stable token
''' made from the number, so that code comparing two hidden values stays consistent.
''' </summary>
Public Module ea

    Public Function aox(n As Integer) As String
        Return "aox" & n
    End Function

End Module
