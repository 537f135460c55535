Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects

Namespace eBook.DataLayer

    ''' <summary>
    ''' Extended template fields (table DOC_CVE02).
    ''' </summary>
    Public Class CLS_DOC_CVE02

        ''' <summary>
        ''' Table name passed to SQLFunctions for every query and write in this class.
        ''' </summary>
        Private Const TableName As String = "DOC_CVE02"

        ''' <summary>
        ''' Stays Nothing until set; the property then returns the system connection string.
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

        Public Function FindBy(Filter As CLS_TemplateFieldInfo) As List(Of CLS_TemplateFieldInfo)
            ' Returns every column of the matching DOC_CVE02 rows.
            Return SQLFunctions.FindBy(TableName, Filter, ConnectionString)
        End Function

        Public Function SimpleHelp_FindBy(Filter As CLS_TemplateFieldInfo) As List(Of CLS_TemplateFieldInfo)
            ' The help list reads only these six columns, so the other properties of each result
            ' keep their defaults.
            Return SQLFunctions.FindBy(TableName, Filter, ConnectionString, "Id, TemplateId, SectionType, FieldName, Description, TabIndex")
        End Function

        Public Function Insert(Field As CLS_TemplateFieldInfo) As Integer
            ' "Id" names the key column; Update uses the same key.
            Return SQLFunctions.Insert(TableName, Field, "Id", ConnectionString)
        End Function

        Public Function Update(Field As CLS_TemplateFieldInfo) As Integer
            Return SQLFunctions.Update(TableName, Field, "Id", ConnectionString)
        End Function

    End Class

End Namespace
