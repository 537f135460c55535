Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace eBook.BusinessLayer.DefaultBooks

    ''' <summary>
    ''' The yearly books of a company (PHR_&lt;company&gt;_&lt;year&gt;[_&lt;tag&gt;]), each on an existing template.
    ''' </summary>
    Public Class CLS_BookDatosPHRbal

        ''' <summary>The book of the company, year and tag, on the template TemplateId.</summary>
        Public Function GetBookStructure(ByVal AssemblyName As String, ByVal TemplateId As Integer, ByVal BookTag As String, ByVal ClaveEmpresa As String, ByVal Year As Integer) As CLS_BookStructure
            Dim name As String = String.Format("PHR_{0}_{1}", ClaveEmpresa, Year) & If(String.IsNullOrEmpty(BookTag), String.Empty, "_" & BookTag)
            Dim book As New CLS_BookInfo With {.Name = name, .Description = name}
            Return New CLS_BookStructure(AssemblyName, book, BookTag, New CLS_Template(TemplateId))
        End Function

    End Class

End Namespace
