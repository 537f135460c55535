' Makes sure the per-company, per-year books built from the main Facturas book's template exist.
' Create_sinfEF_BooksPHR reads that book's template id, asks CLS_BookDatosPHRbal for a book
' structure for each of three book tags in each of three years, and passes every structure to
' CLS_Book.VerifyBookStruct. If the Facturas book is not found, nothing is done.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks

Namespace eBook.BusinessLayer.DefaultBooks
    Public Class CLS_sinfEF_BAL
        ''' <summary>
        ''' ClaveEmpresa is passed unchanged to every structure, so all nine books belong to that
        ''' company.
        ''' </summary>
        Public Sub Create_sinfEF_BooksPHR(ClaveEmpresa As String)
            Dim AssemblyName As String = "PrivoRia"
            Try
                Dim phrBooksBal As CLS_BookDatosPHRbal = New CLS_BookDatosPHRbal
                Dim OBal As New CLS_Book
                ' This initial instance is replaced by the first GetBookStructure result and is
                ' never used itself.
                Dim bookStructure As CLS_BookStructure = New CLS_BookStructure
                Dim BookName As String = Facturas.BookName
                ' Looks up the main book through its own CLS_Book instance; OBal is used only for
                ' the checks that follow.
                Dim bookinfoppal As CLS_BookInfo = New CLS_Book().GetBook(BookName)
                If bookinfoppal IsNot Nothing Then
                    ' Every structure below is built from this one template id, with only the tag
                    ' and the year changing.
                    Dim templateid As Integer = bookinfoppal.TemplateId
                    ' Years are handled in this order: the current year, the next year, then the
                    ' previous year. If Now.Year is Y, the books are made for Y, then Y+1, then
                    ' Y-1, with three tags each.
                    bookStructure = phrBooksBal.GetBookStructure(AssemblyName, templateid,
                                                Facturas.FacturasFieldCollection.BookTag,
                                                ClaveEmpresa, Now.Year)
                    ' Each structure is checked right after it is built, with True as the second
                    ' argument every time, before the variable is reused for the next one.
                    OBal.VerifyBookStruct(bookStructure, True)
                    bookStructure = phrBooksBal.GetBookStructure(AssemblyName, templateid,
                                                FacturaDatosAduana.DatosAduanaFieldCollection.BookTag,
                                                ClaveEmpresa, Now.Year)
                    OBal.VerifyBookStruct(bookStructure, True)
                    ' The third tag is an empty string, giving a third book alongside the Facturas
                    ' and DatosAduana tags.
                    bookStructure = phrBooksBal.GetBookStructure(AssemblyName, templateid,
                                                "",
                                                ClaveEmpresa, Now.Year)
                    OBal.VerifyBookStruct(bookStructure, True)
                    bookStructure = phrBooksBal.GetBookStructure(AssemblyName, templateid,
                                                Facturas.FacturasFieldCollection.BookTag,
                                                ClaveEmpresa, Now.Year + 1)
                    OBal.VerifyBookStruct(bookStructure, True)
                    bookStructure = phrBooksBal.GetBookStructure(AssemblyName, templateid,
                                                FacturaDatosAduana.DatosAduanaFieldCollection.BookTag,
                                                ClaveEmpresa, Now.Year + 1)
                    OBal.VerifyBookStruct(bookStructure, True)
                    bookStructure = phrBooksBal.GetBookStructure(AssemblyName, templateid,
                                                "",
                                                ClaveEmpresa, Now.Year + 1)
                    OBal.VerifyBookStruct(bookStructure, True)
                    bookStructure = phrBooksBal.GetBookStructure(AssemblyName, templateid,
                                                Facturas.FacturasFieldCollection.BookTag,
                                                ClaveEmpresa, Now.Year - 1)
                    OBal.VerifyBookStruct(bookStructure, True)
                    bookStructure = phrBooksBal.GetBookStructure(AssemblyName, templateid,
                                                FacturaDatosAduana.DatosAduanaFieldCollection.BookTag,
                                                ClaveEmpresa, Now.Year - 1)
                    OBal.VerifyBookStruct(bookStructure, True)
                    bookStructure = phrBooksBal.GetBookStructure(AssemblyName, templateid,
                                                "",
                                                ClaveEmpresa, Now.Year - 1)
                    OBal.VerifyBookStruct(bookStructure, True)


                End If

            Catch ex As Exception
                ' Any failure stops the remaining checks, is written to the console, and is
                ' rethrown as a plain Exception whose text includes the original message.
                Dim ErrorDescription As String = String.Format("Error al Generar los Libros de Sinfonia Express  - ""{0}""", ex.Message)
                Console.WriteLine(ErrorDescription)
                Throw New Exception(ErrorDescription)
            End Try

        End Sub

    End Class
End Namespace
