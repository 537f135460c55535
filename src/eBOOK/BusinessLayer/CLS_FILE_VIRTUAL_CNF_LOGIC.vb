' Exposes a book's file import settings by copying them from a data-layer
' CLS_FILE_VIRTUAL_CNF_DATA object. These are the worksheet name, the book name, per-column arrays
' and the last imported file and date. Each constructor builds that object, either default or for
' one book id, then calls reload, which copies every value once.
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

Namespace eBook.BusinessLayer

    Public Class CLS_FILE_VIRTUAL_CNF_LOGIC

#Region "Private Members"
        ''' <summary>
        ''' Source of every value reload copies; later changes to it reach these properties only
        ''' through another reload.
        ''' </summary>
        Private FILE_VIRTUAL_CNF_SERVER As CLS_FILE_VIRTUAL_CNF_DATA
        Private Shared CONFIG As CLS_Config99 = PROCNASA.GLOBAL.CONFIG
        Property lastImportDate As Date
        Property lastFileImported As String
        Property bookCode As Integer
        Property templateCode As Integer


#Region "Properties"
        ''' <summary>
        ''' The array properties below hold the same array instances as the data object, because
        ''' arrays are assigned by reference, so changing an element here changes it there too.
        ''' </summary>
        Property WorkSheetName As String
        Property BookName As String
        Property IncludeColumn As String()
        Property KeyColumn As String()
        Property ColumnName As String()
        Property ColumnType As String()
        Property ColumnCode As Integer()
        Property OriginalName As String()

#End Region

#Region "Constructor"
        Public Sub New()
            FILE_VIRTUAL_CNF_SERVER = New CLS_FILE_VIRTUAL_CNF_DATA

            reload()

        End Sub

        Public Sub New(ByVal BookId As Integer)

            FILE_VIRTUAL_CNF_SERVER = New CLS_FILE_VIRTUAL_CNF_DATA(BookId)
            reload()

        End Sub
#End Region

#End Region

#Region "Private Methods"
        Private Sub reload()

            bookCode = FILE_VIRTUAL_CNF_SERVER.bookCode
            BookName = FILE_VIRTUAL_CNF_SERVER.BookName
            ColumnCode = FILE_VIRTUAL_CNF_SERVER.ColumnCode
            ColumnName = FILE_VIRTUAL_CNF_SERVER.ColumnName
            ColumnType = FILE_VIRTUAL_CNF_SERVER.ColumnType
            IncludeColumn = FILE_VIRTUAL_CNF_SERVER.IncludeColumn
            KeyColumn = FILE_VIRTUAL_CNF_SERVER.KeyColumn
            lastFileImported = FILE_VIRTUAL_CNF_SERVER.lastFileImported
            lastImportDate = FILE_VIRTUAL_CNF_SERVER.lastImportDate
            templateCode = FILE_VIRTUAL_CNF_SERVER.templateCode
            WorkSheetName = FILE_VIRTUAL_CNF_SERVER.WorkSheetName
            OriginalName = FILE_VIRTUAL_CNF_SERVER.OriginalName

        End Sub
#End Region

    End Class ' CLS_FILE_VIRTUAL_CNF_LOGIC

End Namespace 'LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
