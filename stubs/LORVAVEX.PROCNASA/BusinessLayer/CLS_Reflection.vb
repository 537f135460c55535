' Stand-in for the vendor framework's reflection helper (LORVAVEX.PROCNASA.BusinessLayer.CLS_Reflection).
Imports System.Reflection

Namespace BusinessLayer

    Public Class CLS_Reflection

        ''' <summary>A new object of the source's type with the values of its public read-write properties (a shallow copy).</summary>
        Public Shared Function CopyPropertyValues(Source As Object) As Object
            If Source Is Nothing Then Return Nothing
            Dim copy As Object = Activator.CreateInstance(Source.GetType)
            For Each p As PropertyInfo In Source.GetType.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
                If p.CanRead AndAlso p.CanWrite AndAlso p.GetIndexParameters.Length = 0 Then p.SetValue(copy, p.GetValue(Source))
            Next
            Return copy
        End Function

    End Class

End Namespace
