Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer

    ''' <summary>
    ''' A note on one field of a book record (table NOTAS_CAMPO): book (Cve_Bloq), document
    ''' (Num_Doc), section (Tipo_Sec), detail row (Renglon) and field (Campo).
    ''' </summary>
    Public Class CLS_NOTAS_CAMPO

        Private Const TableName As String = "NOTAS_CAMPO"

        Public Property Id As Integer
        Public Property Cve_Bloq As Integer
        Public Property Num_Doc As Integer
        Public Property Campo As String
        Public Property Tipo_Sec As Char
        Public Property Renglon As Integer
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

        Public Sub New()
        End Sub

        ''' <summary>Loads the note with this Id; when there is none every property keeps its default.</summary>
        Public Sub New(Id As Integer)
            Dim table = SqlHelper.ExecuteDatatable("SELECT * FROM NOTAS_CAMPO WHERE Id = @Id", ConnectionString, New SqlParameter("@Id", Id))
            Dim found = SQLFunctions.ToEntities(Of CLS_NOTAS_CAMPO)(table).FirstOrDefault
            If found IsNot Nothing Then
                Me.Id = found.Id : Cve_Bloq = found.Cve_Bloq : Num_Doc = found.Num_Doc : Campo = found.Campo
                Tipo_Sec = found.Tipo_Sec : Renglon = found.Renglon : Nota = found.Nota
            End If
        End Sub

        ''' <summary>Returns the new Id.</summary>
        Public Function Insert() As Integer
            Return SQLFunctions.Insert(TableName, Me, "Id", ConnectionString)
        End Function

        Public Function Update() As Integer
            Return SQLFunctions.Update(TableName, Me, "Id", ConnectionString)
        End Function

        ''' <summary>Query by example: filters on the properties that differ from a new instance.</summary>
        Public Shared Function findBy(Note As CLS_NOTAS_CAMPO) As CLS_NOTAS_CAMPO()
            Return SQLFunctions.FindBy(TableName, Note, Note.ConnectionString).ToArray
        End Function

    End Class

End Namespace
