' Keeps a copy of the schedule settings in Config_Schedule.xml under the process's current
' directory and converts between that file and CLS_ScheduleUserConfigurationInfo. GetEntityObject
' reads the first row of the first table into a new info object, and Save writes an info object
' back into that same row and rewrites the file. Colors travel as the signed integers of
' Color.ToArgb and come back through Color.FromArgb. Save only updates an existing file, so the
' file, its row and its columns must already exist before Save can write anything.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Data.SqlTypes
Imports System.IO
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace eBook.BusinessLayer.InternalBooks

Public Class CLS_ScheduleUserConfiguration

    ''' <summary>
    ''' Returns Nothing when the file is missing or its first table has no rows. Otherwise the two
    ''' hour columns are copied as trimmed text, where a DBNull becomes an empty string, and the
    ''' other columns override the info object's defaults only when they are not DBNull. Any
    ''' failure, such as a missing required column or text that CInt cannot parse, is rethrown as a
    ''' plain Exception carrying only the message, so callers lose the original exception type.
    ''' </summary>
    Public Shared Function GetEntityObject() As CLS_ScheduleUserConfigurationInfo

        Dim instance As CLS_ScheduleUserConfigurationInfo = Nothing
        Try

            ' Environment.CurrentDirectory is the working directory at the time of the call, which
            ' can differ from the executable's folder, so the same code can look in different
            ' places.
            Dim FilePath As String = String.Format("{0}\Config_Schedule.xml", Environment.CurrentDirectory)
            Dim FileInf As New FileInfo(FilePath)
            Dim ds As New DataSet
            Dim dr As DataRow
            If FileInf.Exists Then
                ' Without a schema, ReadXml infers the columns from the file as strings, which is
                ' why the values below go through ToString, Trim and CInt.
                ds.ReadXml(FilePath)

                If ds.Tables IsNot Nothing AndAlso _
                    ds.Tables.Count > 0 AndAlso _
                    ds.Tables(0) IsNot Nothing AndAlso _
                    ds.Tables(0).Rows.Count > 0 Then

                    ' Only the first row is used; any extra rows in the file are ignored.
                    dr = ds.Tables(0).Rows.Item(0)
                    Dim config As New CLS_ScheduleUserConfigurationInfo
                    With config

                        .InitialHour = dr("m_InitialHour").ToString.Trim
                        .FinalHour = dr("m_FinalHour").ToString.Trim
                        ' Obteniendo Intervalo
                        If IsDBNull(dr("m_Interval")) Then Else .Interval = CInt(dr("m_Interval"))
                        ' Obteniendo AnticipationDays
                        If IsDBNull(dr("m_AnticipationDays")) Then Else .AnticipationDays = CInt(dr("m_AnticipationDays"))
                        ' Obteniendo Colores
                        If IsDBNull(dr("m_BackgroundCancelledColor")) Then Else .BackgroundCancelledColor = Color.FromArgb(CInt(dr("m_BackgroundCancelledColor").ToString.Trim))
                        ' Round-trip example: opaque blue is written by ToArgb as -16776961, and
                        ' FromArgb on that integer rebuilds the same color, alpha included.
                        If IsDBNull(dr("m_BackgroundColor")) Then Else .BackgroundColor = Color.FromArgb(CInt(dr("m_BackgroundColor").ToString.Trim))
                        If IsDBNull(dr("m_BackgroundFinishedColor")) Then Else .BackgroundFinishedColor = Color.FromArgb(CInt(dr("m_BackgroundFinishedColor").ToString.Trim))
                        If IsDBNull(dr("m_BackgroundInProcessColor")) Then Else .BackgroundInProcessColor = Color.FromArgb(CInt(dr("m_BackgroundInProcessColor").ToString.Trim))
                        If IsDBNull(dr("m_DurationCancelledColor")) Then Else .DurationCancelledColor = Color.FromArgb(CInt(dr("m_DurationCancelledColor").ToString.Trim))
                        If IsDBNull(dr("m_DurationColor")) Then Else .DurationColor = Color.FromArgb(CInt(dr("m_DurationColor").ToString.Trim))
                        If IsDBNull(dr("m_DurationFinishedColor")) Then Else .DurationFinishedColor = Color.FromArgb(CInt(dr("m_DurationFinishedColor").ToString.Trim))
                        If IsDBNull(dr("m_DurationInProcessColor")) Then Else .DurationInProcessColor = Color.FromArgb(CInt(dr("m_DurationInProcessColor").ToString.Trim))
                        If IsDBNull(dr("m_TextCancelledColor")) Then Else .TextCancelledColor = Color.FromArgb(CInt(dr("m_TextCancelledColor").ToString.Trim))
                        If IsDBNull(dr("m_TextColor")) Then Else .TextColor = Color.FromArgb(CInt(dr("m_TextColor").ToString.Trim))
                        If IsDBNull(dr("m_TextFinishedColor")) Then Else .TextFinishedColor = Color.FromArgb(CInt(dr("m_TextFinishedColor").ToString.Trim))
                        If IsDBNull(dr("m_TextInProcessColor")) Then Else .TextInProcessColor = Color.FromArgb(CInt(dr("m_TextInProcessColor").ToString.Trim))

                        ' These columns are optional. Files without them still load, and the
                        ' properties keep their defaults.
                        If ds.Tables(0).Columns.Contains("m_ViewExpiredActivities") Then
                            ' CBool accepts the true or false text that WriteXml produces for the
                            ' Boolean that Save stores.
                            If IsDBNull(dr("m_ViewExpiredActivities")) Then Else .ViewExpiredActivities = CBool(dr("m_ViewExpiredActivities"))
                        End If
                        If ds.Tables(0).Columns.Contains("m_BackgroundFinalizadoColor") Then
                            If IsDBNull(dr("m_BackgroundFinalizadoColor")) Then Else .BackgroundFinalizadoColor = Color.FromArgb(CInt(dr("m_BackgroundFinalizadoColor").ToString.Trim))
                        End If
                        If ds.Tables(0).Columns.Contains("m_DurationFinalizadoColor") Then
                            If IsDBNull(dr("m_DurationFinalizadoColor")) Then Else .DurationFinalizadoColor = Color.FromArgb(CInt(dr("m_DurationFinalizadoColor").ToString.Trim))
                        End If
                        If ds.Tables(0).Columns.Contains("m_TextFinalizadoColor") Then
                            If IsDBNull(dr("m_TextFinalizadoColor")) Then Else .TextFinalizadoColor = Color.FromArgb(CInt(dr("m_TextFinalizadoColor").ToString.Trim))
                        End If

                    End With
                    ds.Dispose()
                    instance = config
                End If
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("Error al Obtener Configuraciones. {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try


        Return instance

    End Function

    ''' <summary>
    ''' Unlike GetEntityObject, this is an instance method. It throws on Nothing. When the file is
    ''' missing, it writes nothing and falls through to the Boolean default, False, so True means
    ''' the file was rewritten. There is no Try block, so file and column errors reach the caller
    ''' unwrapped.
    ''' </summary>
    Public Function Save(ByVal ScheduleUserConfigInfo As CLS_ScheduleUserConfigurationInfo) As Boolean

        If ScheduleUserConfigInfo Is Nothing Then
            Throw New Exception("No Existen Datos a Guardar")
        End If
        Dim FilePath As String = String.Format("{0}\Config_Schedule.xml", Environment.CurrentDirectory)
        Dim FileInf As New FileInfo(FilePath)
        Dim ds As New DataSet
        If FileInf.Exists Then
            With ScheduleUserConfigInfo
                ' Row 0 of table 0 must exist, and every column assigned here without a Contains
                ' check must be present. That includes m_ViewExpiredActivities, which
                ' GetEntityObject treats as optional; a missing column makes its assignment throw.
                ds.ReadXml(FilePath)
                ds.Tables(0).Rows(0).Item("m_InitialHour") = .InitialHour
                ds.Tables(0).Rows(0).Item("m_FinalHour") = .FinalHour
                ' Obteniendo el intervalo de tiempo entre fechas
                ds.Tables(0).Rows(0).Item("m_Interval") = .Interval
                ' Obteniendo Días Anticipación
                ds.Tables(0).Rows(0).Item("m_AnticipationDays") = .AnticipationDays.ToString
                ds.Tables(0).Rows(0).Item("m_ViewExpiredActivities") = .ViewExpiredActivities
                ' Obteniendo los colores
                ds.Tables(0).Rows(0).Item("m_DurationColor") = .DurationColor.ToArgb
                ds.Tables(0).Rows(0).Item("m_TextColor") = .TextColor.ToArgb
                ds.Tables(0).Rows(0).Item("m_BackgroundColor") = .BackgroundColor.ToArgb
                ds.Tables(0).Rows(0).Item("m_DurationInProcessColor") = .DurationInProcessColor.ToArgb
                ds.Tables(0).Rows(0).Item("m_TextInProcessColor") = .TextInProcessColor.ToArgb
                ds.Tables(0).Rows(0).Item("m_BackgroundInProcessColor") = .BackgroundInProcessColor.ToArgb
                ds.Tables(0).Rows(0).Item("m_DurationFinishedColor") = .DurationFinishedColor.ToArgb
                ds.Tables(0).Rows(0).Item("m_TextFinishedColor") = .TextFinishedColor.ToArgb
                ds.Tables(0).Rows(0).Item("m_BackgroundFinishedColor") = .BackgroundFinishedColor.ToArgb
                ds.Tables(0).Rows(0).Item("m_DurationCancelledColor") = .DurationCancelledColor.ToArgb
                ds.Tables(0).Rows(0).Item("m_TextCancelledColor") = .TextCancelledColor.ToArgb
                ds.Tables(0).Rows(0).Item("m_BackgroundCancelledColor") = .BackgroundCancelledColor.ToArgb

                ' The Finalizado columns are written only if the file already has them; Save never
                ' adds columns, so an older file goes on lacking them.
                If ds.Tables(0).Columns.Contains("m_DurationFinalizadoColor") Then
                    ds.Tables(0).Rows(0).Item("m_DurationFinalizadoColor") = .DurationFinalizadoColor.ToArgb
                End If

                If ds.Tables(0).Columns.Contains("m_TextFinalizadoColor") Then
                    ds.Tables(0).Rows(0).Item("m_TextFinalizadoColor") = .TextFinalizadoColor.ToArgb
                End If

                If ds.Tables(0).Columns.Contains("m_BackgroundFinalizadoColor") Then
                    ds.Tables(0).Rows(0).Item("m_BackgroundFinalizadoColor") = .BackgroundFinalizadoColor.ToArgb
                End If


                ' Overwrites the whole file with the updated data and no schema, so the next read
                ' infers the columns again.
                ds.WriteXml(FilePath)

            End With
            ds.Dispose()
            Return True

        End If

    End Function


End Class
End Namespace
