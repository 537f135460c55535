' Plain stand-in for the Crystal Reports engine (CrystalDecisions.CrystalReports.Engine): a report object
' with its sections and parameter fields, nothing rendered. The report definition (.rpt) that would name
' the sections and parameters is not here, so each list holds as many entries as the report asks for.
Namespace CrystalDecisions.CrystalReports.Engine

    Public Class ReportClass
        Public Overridable Property ResourceName As String
        Public Overridable Property NewGenerator As Boolean
        Public Overridable Property FullResourceName As String
        Public ReadOnly Property ReportDefinition As New ReportDefinition
        Public ReadOnly Property DataDefinition As New DataDefinition
    End Class

    Public Class ReportDefinition
        Public ReadOnly Property Sections As New GrowingList(Of Section)(Function(i) New Section With {.Name = "Section" & (i + 1)})
    End Class

    Public Class DataDefinition
        Public ReadOnly Property ParameterFields As New GrowingList(Of [Shared].IParameterField)(Function(i) New ParameterField With {.Name = "Parameter" & (i + 1)})
    End Class

    Public Class Section
        Public Property Name As String
    End Class

    Friend Class ParameterField
        Implements [Shared].IParameterField
        Public Property Name As String Implements [Shared].IParameterField.Name
        Public Property Value As Object Implements [Shared].IParameterField.Value
    End Class

    ''' <summary>A list whose entry i exists once asked for, made by the given factory.</summary>
    Public Class GrowingList(Of T)
        Private ReadOnly mItems As New List(Of T)
        Private ReadOnly mFactory As Func(Of Integer, T)

        Friend Sub New(Factory As Func(Of Integer, T))
            mFactory = Factory
        End Sub

        Default Public ReadOnly Property Item(Index As Integer) As T
            Get
                While mItems.Count <= Index
                    mItems.Add(mFactory(mItems.Count))
                End While
                Return mItems(Index)
            End Get
        End Property
    End Class

End Namespace

Namespace CrystalDecisions.Shared

    Public Interface IParameterField
        Property Name As String
        Property Value As Object
    End Interface

End Namespace
