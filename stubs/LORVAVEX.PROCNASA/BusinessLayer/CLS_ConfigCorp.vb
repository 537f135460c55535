' Stand-in for the vendor framework's corporate configuration (LORVAVEX.PROCNASA.BusinessLayer.CLS_ConfigCorp),
' kept in an XML file.
Namespace BusinessLayer

    Public Class CLS_ConfigCorp

        Public ReadOnly Property FileName As String
        Public Property DbMinetraServer As String = String.Empty
        Public Property DbMinetraUser As String = String.Empty
        Public Property DbMinetraPassword As String = String.Empty
        Public Property DbMinetraDataBase As String = String.Empty
        Public Property LicenseSerial As String = String.Empty

        Public Sub New(FileName As String)
            Me.FileName = FileName
        End Sub

    End Class

End Namespace
