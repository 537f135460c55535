' Stand-in for the vendor framework's form helpers (LORVAVEX.PROCNASA.ModFunciones).
Public Module ModFunciones

    ''' <summary>True while a form is being designed rather than run; the host sets it.</summary>
    Public Property DesignMode As Boolean

End Module
