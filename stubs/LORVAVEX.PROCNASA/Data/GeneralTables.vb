' Stand-in for the vendor framework's typed dataset of general tables (LORVAVEX.PROCNASA.Data.GeneralTables):
' only the progress table (Value, Maximum, Message) that long tasks report through.
Namespace Data

    Public Class GeneralTables
        Inherits DataSet

        Public Class ProgressTableDataTable
            Inherits DataTable

            Public Sub New()
                MyBase.New("ProgressTable")
                Columns.Add("Value", GetType(Integer)).DefaultValue = 0
                Columns.Add("Maximum", GetType(Integer)).DefaultValue = 0
                Columns.Add("Message", GetType(String)).DefaultValue = String.Empty
            End Sub

            Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
                Return New ProgressTableRow(builder)
            End Function

            Protected Overrides Function GetRowType() As Type
                Return GetType(ProgressTableRow)
            End Function
        End Class

        Public Class ProgressTableRow
            Inherits DataRow

            Friend Sub New(builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property Value As Integer
                Get
                    Return CInt(Me("Value"))
                End Get
                Set(v As Integer)
                    Me("Value") = v
                End Set
            End Property

            Public Property Maximum As Integer
                Get
                    Return CInt(Me("Maximum"))
                End Get
                Set(v As Integer)
                    Me("Maximum") = v
                End Set
            End Property

            Public Property Message As String
                Get
                    Return CStr(Me("Message"))
                End Get
                Set(v As String)
                    Me("Message") = v
                End Set
            End Property
        End Class

    End Class

End Namespace
