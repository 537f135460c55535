Imports System.Drawing

Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' The agenda settings: working hours, interval, notice days and the colours of each activity
    ''' state. Each property is kept in the column m_ followed by its name.
    ''' </summary>
    Public Class CLS_ScheduleUserConfigurationInfo
        Public Property InitialHour As String
        Public Property FinalHour As String
        Public Property Interval As Integer
        Public Property AnticipationDays As Integer
        Public Property ViewExpiredActivities As Boolean
        Public Property DurationColor As Color
        Public Property TextColor As Color
        Public Property BackgroundColor As Color
        Public Property DurationInProcessColor As Color
        Public Property TextInProcessColor As Color
        Public Property BackgroundInProcessColor As Color
        Public Property DurationFinishedColor As Color
        Public Property TextFinishedColor As Color
        Public Property BackgroundFinishedColor As Color
        Public Property DurationCancelledColor As Color
        Public Property TextCancelledColor As Color
        Public Property BackgroundCancelledColor As Color
        Public Property DurationFinalizadoColor As Color
        Public Property TextFinalizadoColor As Color
        Public Property BackgroundFinalizadoColor As Color
    End Class

End Namespace
