Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer

    ''' <summary>
    ''' The note of a record (table NOTAS), one per table name (TabName) and document number.
    ''' </summary>
    Public Class CLS_NOTAS

        ''' <summary>
        ''' Used only by Insert and Update; the loading constructor names NOTAS directly in its
        ''' query.
        ''' </summary>
        Private Const TableName As String = "NOTAS"

        ''' <summary>
        ''' Update matches on Id, which stays 0 when the constructor found no note.
        ''' </summary>
        Public Property Id As Integer
        Public Property TabName As String
        Public Property Num_Doc As Integer
        Public Property Nota As String

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' Leaves every property at its default, so the values must be filled in before Insert.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>Loads the stored note; when there is none every property keeps its default.</summary>
        Public Sub New(TabName As String, Num_Doc As Integer)
            ' Inside the constructor mConnectionString cannot have been set yet, so this query
            ' always runs on the global system connection string.
            Dim table = SqlHelper.ExecuteDatatable("SELECT * FROM NOTAS WHERE TabName = @TabName AND Num_Doc = @Num_Doc", ConnectionString,
                New SqlParameter("@TabName", TabName), New SqlParameter("@Num_Doc", Num_Doc))
            ' When several rows share the TabName and Num_Doc, only the first one returned is
            ' kept.
            Dim found = SQLFunctions.ToEntities(Of CLS_NOTAS)(table).FirstOrDefault
            If found IsNot Nothing Then
                ' Me is needed because the constructor's parameters TabName and Num_Doc hide the
                ' properties of the same names.
                Id = found.Id : Me.TabName = found.TabName : Me.Num_Doc = found.Num_Doc : Nota = found.Nota
            End If
        End Sub

        ''' <summary>Returns the new Id.</summary>
        Public Function Insert() As Integer
            Return SQLFunctions.Insert(TableName, Me, "Id", ConnectionString)
        End Function

        Public Function Update() As Integer
            ' On a note that was not found, Id is 0.
            Return SQLFunctions.Update(TableName, Me, "Id", ConnectionString)
        End Function

    End Class

End Namespace
