' Stand-in for the vendor framework's secured element (LORVAVEX.PROCNASA.Classes.CLS_ELEMENTO) and its
' functions (eFuncion): the functions granted to an element such as a user. Nothing is granted until
' the host grants it.
Namespace Classes

    Public Enum eFuncion
        Modificar
    End Enum

    Public Class CLS_ELEMENTO

        Private ReadOnly mGranted As New HashSet(Of eFuncion)

        Public Property Permisos(Funcion As eFuncion) As Boolean
            Get
                Return mGranted.Contains(Funcion)
            End Get
            Set(value As Boolean)
                If value Then mGranted.Add(Funcion) Else mGranted.Remove(Funcion)
            End Set
        End Property

    End Class

End Namespace
