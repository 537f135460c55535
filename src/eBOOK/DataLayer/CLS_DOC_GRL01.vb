Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL

Namespace eBook.DataLayer

    ''' <summary>
    ''' A general field of a template with its layout (table DOC_GRL01). F_Obs is the data-type
    ''' code the help screens show: "1" a date, "2" a profile, "3" a year.
    ''' </summary>
    Public Class CLS_DOC_GRL01

        ''' <summary>
        ''' Table name used by every FindBy, SimpleHelp_FindBy, Insert and Update of this class.
        ''' </summary>
        Private Const TableName As String = "DOC_GRL01"

        ''' <summary>
        ''' Key column passed to Insert and Update.
        ''' </summary>
        Public Property Id_Dato01 As Integer
        Public Property Cve_Doc As Integer
        Public Property Tipo_Sec As String
        Public Property Nombre As String
        Public Property Dato_Gen As String
        ''' <summary>
        ''' A Char, so only the first character of the data-type code is held.
        ''' </summary>
        Public Property F_Obs As Char
        Public Property Idx_Tab As Integer
        Public Property Multiple As String
        Public Property Tipo_Campo As String
        Public Property Coord_X As Integer
        Public Property Coord_Y As Integer
        Public Property Longitud As Integer
        Public Property Ancho As Integer
        Public Property Letra As String
        Public Property Obligatorio As Boolean
        Public Property Solo_Lectura As Boolean
        Public Property Oculto As Boolean
        Public Property Valor_Def As String
        Public Property Id_Ayuda As Integer
        Public Property Tabla_Ayuda As Integer
        Public Property Campo_Ayuda As String
        Public Property Campo_Padre As String
        Public Property Campo_Filtro As String
        Public Property Campo_Llave As Boolean
        Public Property Campo_Base As Integer
        Public Property Es_Email As Boolean
        Public Property Pagina As Integer
        Public Property Documentacion As String

        Public Shared Function FindBy(Filter As CLS_DOC_GRL01) As CLS_DOC_GRL01()
            ' Uses the system connection string; the overload below takes any library.
            Return FindBy(Filter, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        End Function

        Public Shared Function FindBy(Filter As CLS_DOC_GRL01, ConnectionString As String) As CLS_DOC_GRL01()
            ' SQLFunctions returns a list; it is turned into an array for callers.
            Return SQLFunctions.FindBy(TableName, Filter, ConnectionString).ToArray
        End Function

        Public Shared Function SimpleHelp_FindBy(Filter As CLS_DOC_GRL01) As CLS_DOC_GRL01()
            ' Same shortcut to the system connection string, for the help list.
            Return SimpleHelp_FindBy(Filter, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        End Function

        Public Shared Function SimpleHelp_FindBy(Filter As CLS_DOC_GRL01, ConnectionString As String) As CLS_DOC_GRL01()
            ' Only these eight columns are read. The layout, help and flag properties of each
            ' result keep their defaults, so such results are unfit for passing to Update.
            Return SQLFunctions.FindBy(TableName, Filter, ConnectionString, "Id_Dato01, Cve_Doc, Tipo_Sec, Nombre, Dato_Gen, F_Obs, Idx_Tab, Multiple").ToArray
        End Function

        Public Function Insert(ConnectionString As String) As Integer
            ' The instance writes itself; the connection string is passed per call, since this
            ' class holds none.
            Return SQLFunctions.Insert(TableName, Me, "Id_Dato01", ConnectionString)
        End Function

        Public Function Update(ConnectionString As String) As Integer
            ' Rows are matched on Id_Dato01, so that property must hold the stored key.
            Return SQLFunctions.Update(TableName, Me, "Id_Dato01", ConnectionString)
        End Function

    End Class

End Namespace
