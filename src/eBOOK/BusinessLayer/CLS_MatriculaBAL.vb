Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.BusinessLayer

    ''' <summary>Folio series (table Matriculas): each gives its folios in turn.</summary>
    Public Class CLS_MatriculaBAL

        ''' <summary>
        ''' Stays Nothing until set, so the getter falls back to the system connection string; every
        ''' query of the class goes through ConnectionString.
        ''' </summary>
        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>Nothing when there is no such series.</summary>
        Public Function GetMatriculas(ByVal Serie As String) As CLS_MatriculaInfo
            ' FindBy narrows the rows by Serie, then the case-insensitive comparison keeps only a
            ' row whose Serie equals the argument apart from case, so "a1" finds series "A1"; of
            ' several such rows the first is taken.
            Return SQLFunctions.FindBy("Matriculas", New CLS_MatriculaInfo With {.Serie = Serie}, ConnectionString).FirstOrDefault(Function(m) String.Equals(m.Serie, Serie, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Sub Insert(ByVal Matricula As CLS_MatriculaInfo)
            ' Values go as SQL parameters, not into the statement text; NextFol is stored as given
            ' and is the first folio GetFolio reports for the series.
            SqlHelper.ExecuteNonQuery("INSERT INTO Matriculas (Serie, Descripcion, NextFol) VALUES (@Serie, @Descripcion, @NextFol)", ConnectionString,
                                      New SqlParameter("@Serie", Matricula.Serie), New SqlParameter("@Descripcion", Matricula.Descripcion), New SqlParameter("@NextFol", Matricula.NextFol))
        End Sub

        ''' <summary>The folio the series gives next; 0 when there is no such series.</summary>
        Public Function GetFolio(ByVal Serie As String) As Integer
            ' Reading does not advance the series: calling GetFolio and then UpdateFol is the
            ' order that hands out the folios one after another.
            Dim matricula As CLS_MatriculaInfo = GetMatriculas(Serie)
            Return If(matricula Is Nothing, 0, matricula.NextFol)
        End Function

        ''' <summary>Moves the series on to its following folio.</summary>
        Public Sub UpdateFol(ByVal Serie As String)
            ' The increment is made on the stored value, e.g. NextFol 41 becomes 42; when no row
            ' has this Serie, no row changes.
            SqlHelper.ExecuteNonQuery("UPDATE Matriculas SET NextFol = NextFol + 1 WHERE Serie = @Serie", ConnectionString, New SqlParameter("@Serie", Serie))
        End Sub

    End Class

End Namespace
