Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace Corp.DataLayer

    ''' <summary>
    ''' A project of the corporate database (table t_Project), whose server, user and password of
    ''' each database are stored encrypted.
    ''' </summary>
    Public Class CLS_Project

        ''' <summary>
        ''' Turns one t_Project row into a CLS_ProjectInfo and decrypts nine fields: the server,
        ''' user and password of each of the Password, Estuder and Ebook databases.
        ''' </summary>
        Public Function GetEntityObjectDecrypt(Row As DataRow) As CLS_ProjectInfo
            ' Clone copies only the schema, and ImportRow puts a copy of the row into it.
            ' ToEntities needs a whole table, and the row's own table may hold other rows, so
            ' index 0 is always this row.
            Dim table As DataTable = Row.Table.Clone()
            table.ImportRow(Row)
            Dim info As CLS_ProjectInfo = SQLFunctions.ToEntities(Of CLS_ProjectInfo)(table)(0)
            With info
                ' Each field is replaced in place by the Decrypt result of its stored value, so
                ' the returned info holds plain values.
                .PasswordServer = CLS_Encryption.Decrypt(.PasswordServer)
                .PasswordUser = CLS_Encryption.Decrypt(.PasswordUser)
                .PasswordPassword = CLS_Encryption.Decrypt(.PasswordPassword)
                .EstuderServer = CLS_Encryption.Decrypt(.EstuderServer)
                .EstuderUser = CLS_Encryption.Decrypt(.EstuderUser)
                .EstuderPassword = CLS_Encryption.Decrypt(.EstuderPassword)
                .EbookServer = CLS_Encryption.Decrypt(.EbookServer)
                .EbookUser = CLS_Encryption.Decrypt(.EbookUser)
                .EbookPassword = CLS_Encryption.Decrypt(.EbookPassword)
            End With
            Return info
        End Function

    End Class

End Namespace
