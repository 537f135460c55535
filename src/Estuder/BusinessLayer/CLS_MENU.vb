Namespace Estuder.BusinessLayer

    ''' <summary>
    ''' The Estuder menu.
    ''' </summary>
    Public Class CLS_MENU

        Private ReadOnly mdl As New DataLayer.CLS_MENU

        Public Property ConnectionString As String
            Get
                Return mdl.ConnectionString
            End Get
            Set(value As String)
                mdl.ConnectionString = value
            End Set
        End Property

        ''' <summary>Removes the menu items of the satellite (its program code); returns how many.</summary>
        Public Function DeleteSatelliteMenu(ByVal ProgramCode As String) As Integer
            Try
                Return mdl.DeleteSatelliteMenu(ProgramCode)
            Catch ex As Exception
                Dim msg As String = String.Format("Error al eliminar el menú del satélite {0}: {1}", ProgramCode, ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

    End Class

End Namespace
