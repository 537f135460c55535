' Stand-in for the vendor framework's shared enumerations (LORVAVEX.CLS_ENUMERATORS).
Namespace Global.LORVAVEX

    Public Class CLS_ENUMERATORS

        ''' <summary>Outcome of a check: Ok when it holds.</summary>
        Public Enum eBoolean
            No
            Ok
        End Enum

    End Class

End Namespace
