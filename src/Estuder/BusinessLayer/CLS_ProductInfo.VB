Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.PROCNASA.GLOBAL


Namespace Estuder.BusinessLayer
Public Class CLS_ProductInfo
    Private mdl As New LORVAVEX.MINETRA.CoreFoundation.Estuder.DataLayer.CLS_ProductInfo
    Public Const EstuderExeFile As String = "Estuder.exe"
    Public Property ConnectionString() As String
        Get
            Return mdl.ConnectionString
        End Get
        Set(value As String)
            mdl.ConnectionString = value
        End Set
    End Property
    Public Function GetEntityObject() As EntityObjects.CLS_ProductInfo
        Return mdl.GetEntityObject()
    End Function
    Public Function Save(ProductInfo As EntityObjects.CLS_ProductInfo) As Integer
        Try
            Dim iRecordsAffected As Integer = 0
            If ProductInfo IsNot Nothing Then
                If ProductInfo.Id = 0 Then
                    iRecordsAffected = mdl.Insert(ProductInfo)
                Else
                    iRecordsAffected = mdl.Update(ProductInfo)
                End If
                Try
                    Dim serviceLicence As New CLS_LicenseServiceProxy
                    serviceLicence.LicenseServiceActive()
                    serviceLicence.UpdateProjectVersion(CONFIG.ProjectCode, ProductInfo.EstuderVersion)
                Catch
                End Try
                Return iRecordsAffected
            Else
                Throw New Exception(ea.aox(1960341606))
            End If
        Catch ex As Exception
            Dim sMsg As String = String.Format(ea.aox(1960342434), ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
    End Function
    Public Function Save() As Integer
        Try
            Dim EstuderVersion As String = ea.aox(1960343707)
            Dim ProductInfo As EntityObjects.CLS_ProductInfo = mdl.GetEntityObject()
            If Not String.IsNullOrEmpty(EstuderVersion) Then
                ProductInfo.EstuderVersion = EstuderVersion
                Save(ProductInfo)

            End If
            Return ProductInfo.Id
        Catch ex As Exception
            Return -1
        End Try

    End Function
End Class
End Namespace
