Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace eBook.DataLayer

    ''' <summary>
    ''' Reads a dBASE table (.dbf) into a DataTable: character (C), numeric (N, F), date (D) and
    ''' logical (L) fields; any other field type is read as its text. Deleted records are skipped.
    ''' </summary>
    Public Class CLS_DBFQUERY

        ''' <summary>Every record of TableName (the file name, ".dbf" when it has no extension) in the folder Path.</summary>
        Public Shared Function QueryDBF(TableName As String, Path As String) As DataTable
            ' A name that already has an extension is used as given, so "sales" opens sales.dbf
            ' and "sales.DBF" opens itself.
            Dim fileName As String = IO.Path.Combine(Path, If(IO.Path.HasExtension(TableName), TableName, TableName & ".dbf"))
            Dim text As Encoding = Encoding.GetEncoding(1252)
            Dim table As New DataTable(IO.Path.GetFileNameWithoutExtension(TableName))
            ' The header is read in file order: the four bytes before the record count, then the
            ' 32-bit count, the 16-bit header and record lengths, and twenty bytes that end the
            ' fixed header.
            Using reader As New BinaryReader(File.OpenRead(fileName))
                reader.ReadBytes(4)
                Dim recordCount As Integer = reader.ReadInt32()
                Dim headerLength As Integer = reader.ReadInt16()
                Dim recordLength As Integer = reader.ReadInt16()
                reader.ReadBytes(20)
                Dim types As New List(Of Char), lengths As New List(Of Integer)
                ' Each field descriptor is 32 bytes. Its name is in bytes 0 to 10, padded with
                ' zero bytes, its type letter is at byte 11, and its length is at byte 16.
                Dim descriptor(31) As Byte
                Do
                    descriptor(0) = reader.ReadByte()
                    ' A descriptor list ends with the 0x0D byte, which takes the place of the
                    ' first byte of a further descriptor.
                    If descriptor(0) = &HD Then Exit Do
                    reader.Read(descriptor, 1, 31)
                    Dim name As String = text.GetString(descriptor, 0, 11).Split(ChrW(0))(0)
                    Dim type As Char = ChrW(descriptor(11))
                    types.Add(type)
                    lengths.Add(descriptor(16))
                    ' N and F become Decimal, D becomes Date and L becomes Boolean; every other
                    ' type letter becomes a String column.
                    table.Columns.Add(name, If(type = "N"c OrElse type = "F"c, GetType(Decimal), If(type = "D"c, GetType(Date), If(type = "L"c, GetType(Boolean), GetType(String)))))
                Loop
                ' Jumping to the stated header length skips any bytes left after the terminator,
                ' so the first record is read from the right place.
                reader.BaseStream.Position = headerLength
                For r As Integer = 1 To recordCount
                    Dim record As Byte() = reader.ReadBytes(recordLength)
                    ' A short read (a truncated file) or a leading '*' (the deleted flag) skips
                    ' the record, so the table can hold fewer rows than recordCount.
                    If record.Length < recordLength OrElse record(0) = AscW("*"c) Then Continue For
                    Dim row As DataRow = table.NewRow
                    ' Byte 0 of each record is the deletion flag, so the fields start at 1. With
                    ' lengths 10 and 8, the first field is bytes 1 to 10, the second is bytes 11
                    ' to 18, and the record length is 19.
                    Dim offset As Integer = 1
                    For c As Integer = 0 To types.Count - 1
                        Dim value As String = text.GetString(record, offset, lengths(c))
                        offset += lengths(c)
                        row(c) = ToValue(types(c), value)
                    Next
                    table.Rows.Add(row)
                Next
            End Using
            Return table
        End Function

        Private Shared Function ToValue(Type As Char, Value As String) As Object
            ' Numbers and dates are parsed from the trimmed text, so padding on either side does
            ' not matter; "  12.50" gives 12.50.
            Dim trimmed As String = Value.Trim()
            Select Case Type
                Case "N"c, "F"c
                    ' An all-blank number or date becomes DBNull, not zero or a default date.
                    If trimmed = String.Empty Then Return DBNull.Value
                    Return Decimal.Parse(trimmed, NumberStyles.Float, CultureInfo.InvariantCulture)
                Case "D"c
                    If trimmed = String.Empty Then Return DBNull.Value
                    ' A date must be exactly eight digits, year then month then day; any other
                    ' text throws.
                    Return Date.ParseExact(trimmed, "yyyyMMdd", CultureInfo.InvariantCulture)
                Case "L"c
                    Select Case trimmed.ToUpperInvariant()
                        Case "T", "Y" : Return True
                        Case "F", "N" : Return False
                        ' A '?' or blank logical value is read as DBNull.
                        Case Else : Return DBNull.Value
                    End Select
                Case Else
                    ' Character fields keep leading spaces; only the right-hand padding is
                    ' removed.
                    Return Value.TrimEnd()
            End Select
        End Function

    End Class

End Namespace
