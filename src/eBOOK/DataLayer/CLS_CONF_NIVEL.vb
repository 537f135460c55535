Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL

Namespace eBook.DataLayer

    ''' <summary>
    ''' A column of a dashboard (table CONF_NIVEL, key IdTablero): the workspace column (Columna),
    ''' its type code (Tipo), its description column or formula (Col_Descri) and its place (Orden)
    ''' in the dashboard Tablero.
    ''' </summary>
    Public Class CLS_CONF_NIVEL

        Private Const TableName As String = "CONF_NIVEL"

        Public Property IdTablero As Integer
        Public Property Tablero As Integer
        Public Property Columna As String = String.Empty
        Public Property Tipo As String = String.Empty
        Public Property Col_Descri As String = String.Empty
        Public Property Ocultar As Boolean
        Public Property Orden As Integer
        Public Property ShowPercentage As Boolean
        Public Property Estatus As String = String.Empty

        Public Sub New()
        End Sub

        ''' <summary>Loads the column; when there is none every property keeps its default.</summary>
        Public Sub New(ByVal Id As Integer)
            Dim found As CLS_CONF_NIVEL = FindBy(New CLS_CONF_NIVEL With {.IdTablero = Id}).FirstOrDefault(Function(c) c.IdTablero = Id)
            If found IsNot Nothing Then
                IdTablero = found.IdTablero : Tablero = found.Tablero : Columna = found.Columna : Tipo = found.Tipo : Col_Descri = found.Col_Descri
                Ocultar = found.Ocultar : Orden = found.Orden : ShowPercentage = found.ShowPercentage : Estatus = found.Estatus
            End If
        End Sub

        ''' <summary>Query by example, in the columns' order (Orden, then IdTablero).</summary>
        Public Shared Function FindBy(ByVal Filter As CLS_CONF_NIVEL) As List(Of CLS_CONF_NIVEL)
            Return SQLFunctions.FindBy(TableName, Filter, PROCNASA.GLOBAL.CONFIG.SystemConnectionString).OrderBy(Function(c) c.Orden).ThenBy(Function(c) c.IdTablero).ToList
        End Function

    End Class

End Namespace
