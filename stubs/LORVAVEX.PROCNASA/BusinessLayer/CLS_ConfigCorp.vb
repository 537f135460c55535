' Stand-in for the vendor framework's corporate configuration (LORVAVEX.PROCNASA.BusinessLayer.CLS_ConfigCorp),
' kept in an XML file.
Namespace BusinessLayer

    Public Class CLS_ConfigCorp

        Private Shared ReadOnly Names As String() = {"DbMinetraServer", "DbMinetraUser", "DbMinetraPassword", "DbMinetraDataBase", "LicenseSerial"}
        Private mData As DataSet

        Public ReadOnly Property FileName As String
        Public Property DbMinetraServer As String = String.Empty
        Public Property DbMinetraUser As String = String.Empty
        Public Property DbMinetraPassword As String = String.Empty
        Public Property DbMinetraDataBase As String = String.Empty
        Public Property LicenseSerial As String = String.Empty

        Public Sub New(FileName As String)
            Me.FileName = FileName
        End Sub

        ''' <summary>Lays out the file: one table ConfigCorp with a column per setting.</summary>
        Public Sub LoadXMLSchema()
            mData = New DataSet("CONFIG_CORP")
            Dim table As DataTable = mData.Tables.Add("ConfigCorp")
            For Each name As String In Names
                table.Columns.Add(name)
            Next
        End Sub

        ''' <summary>Takes the settings from the file; a missing file leaves them as they are.</summary>
        Public Sub Read()
            If Not IO.File.Exists(FileName) Then Return
            LoadXMLSchema()
            mData.ReadXml(FileName)
            If mData.Tables(0).Rows.Count = 0 Then Return
            For Each name As String In Names
                CallByName(Me, name, CallType.Let, mData.Tables(0).Rows(0)(name).ToString())
            Next
        End Sub

        Public Sub Save()
            If mData Is Nothing Then LoadXMLSchema()
            mData.Tables(0).Rows.Clear()
            mData.Tables(0).Rows.Add(Names.Select(Function(name) CallByName(Me, name, CallType.Get)).ToArray())
            mData.WriteXml(FileName)
        End Sub

    End Class

End Namespace
