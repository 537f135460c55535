' Stand-in for the vendor framework's Excel export (LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel); the
' workbook is written by the EPPlus package (4.5.3.3).
Imports System.IO
Imports OfficeOpenXml

Namespace BusinessLayer

    Public Class CLS_Excel

        ''' <summary>
        ''' Writes the table as the one sheet of the workbook Path\FileName (replacing that file):
        ''' a row of column names, then a row for each row of the table.
        ''' </summary>
        Public Shared Sub Save2ExcelFile(dt As DataTable, Path As String, FileName As String)
            Dim file As New FileInfo(IO.Path.Combine(Path, FileName))
            If file.Exists Then file.Delete()
            Using package As New ExcelPackage(file)
                package.Workbook.Worksheets.Add(If(String.IsNullOrEmpty(dt.TableName), "Hoja1", dt.TableName)).Cells("A1").LoadFromDataTable(dt, True)
                package.Save()
            End Using
        End Sub

    End Class

End Namespace
