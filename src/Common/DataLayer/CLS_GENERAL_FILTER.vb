Namespace Common.DataLayer

    ''' <summary>
    ''' One condition of a query: the column, how it compares with the value, and how it joins the
    ''' condition before it.
    ''' </summary>
    Public Class CLS_GENERAL_FILTER

        Public Enum JoinFilterOperator
            AND_
        End Enum

        Public Enum Comparators
            Equal
            Greater_Than
        End Enum

        Public Property JoinOperator As JoinFilterOperator
        Public Property FieldName As String
        Public Property Comparator As Comparators
        Public Property Value As Object

        Public Sub New(ByVal JoinOperator As JoinFilterOperator, ByVal FieldName As String, ByVal Comparator As Comparators, ByVal Value As Object)
            Me.JoinOperator = JoinOperator
            Me.FieldName = FieldName
            Me.Comparator = Comparator
            Me.Value = Value
        End Sub

    End Class

End Namespace
