' Business-layer wrapper for option type records that forwards each lookup, table fetch, search
' and save to one data-layer object created in the constructor. The connection string is kept here
' and passed on to that object whenever it is set. Save picks insert or update from the record's
' Id and rewraps any failure.
Namespace Estuder.BusinessLayer
Public Class CLS_OptionType
    Private mdl As LORVAVEX.MINETRA.CoreFoundation.Estuder.DataLayer.CLS_EXEC02

    Public Property ConnectionString() As String
        Get
            Return mstrConnectionString
        End Get
        Set(value As String)
            ' The field is stored before the push, so the getter returns the new value even while
            ' mdl is Nothing.
            mstrConnectionString = value
            If Not (mdl Is Nothing) Then
                mdl.ConnectionString = mstrConnectionString
            End If
        End Set
    End Property
    Private mstrConnectionString As String

    Public Sub New()
        mdl = New LORVAVEX.MINETRA.CoreFoundation.Estuder.DataLayer.CLS_EXEC02()
    End Sub

    ''' <summary>
    ''' Constructor de la clase con ConnectionString.
    ''' </summary>
    ''' <param name="ConnectionString">Cadena de conección</param>
    Public Sub New(ConnectionString As String)
        mdl = New LORVAVEX.MINETRA.CoreFoundation.Estuder.DataLayer.CLS_EXEC02(ConnectionString)
        ' Only the field is set here, because the data-layer object already received the string
        ' through its constructor.
        mstrConnectionString = ConnectionString
    End Sub

    Public Function GetEntityObject(Id As Integer) As EntityObjects.CLS_OptionTypeInfo
        Return mdl.GetEntityObject(Id)
    End Function
    Public Function GetEntityObject(OptionType As String) As EntityObjects.CLS_OptionTypeInfo
        Return mdl.GetEntityObject(OptionType)
    End Function
    Public Function GetId(OptionType As String) As Integer
        Return mdl.GetId(OptionType)
    End Function

    Public Function GetOptionTypeTable() As DataTable
        Return mdl.GetOptionTypeTable()
    End Function
    Public Function Save(ExeConfig As LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_OptionTypeInfo) As Integer
        Try
            If Not ExeConfig Is Nothing Then
                ' An Id of 0 marks a record not yet stored, so it is inserted; any other Id,
                ' negatives included, is sent to Update.
                If ExeConfig.Id = 0 Then
                    Return mdl.Insert(ExeConfig)
                Else
                    Return mdl.Update(ExeConfig)
                End If
            Else
                Throw New Exception(ea.aox(1960317235))
            End If
        Catch ex As Exception
            Dim sMsg As String = String.Format(ea.aox(1960341573), ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
    End Function
    Public Function FindBy(ExeConfig As LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_OptionTypeInfo) As List(Of LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_OptionTypeInfo)
        Return mdl.FindBy(ExeConfig)
    End Function
End Class

End Namespace
