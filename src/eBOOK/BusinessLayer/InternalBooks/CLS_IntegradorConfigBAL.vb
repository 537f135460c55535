Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace eBook.BusinessLayer.InternalBooks

    ''' <summary>
    ''' Integration screens: a book shown with its sub-sets, tabs and agenda, found by its key
    ''' (Clave).
    ''' </summary>
    Public Class CLS_IntegradorConfigBAL

        Private ReadOnly mDal As New CLS_IntegradorConfigDAL

        Public Property ConnectionString As String
            Get
                Return mDal.ConnectionString
            End Get
            Set(value As String)
                mDal.ConnectionString = value
            End Set
        End Property

        ''' <summary>The screen with this key; Nothing when there is none.</summary>
        Public Function GetEntityObject(ByVal Clave As String) As CLS_IntegradorConfigInfo
            If String.IsNullOrEmpty(Clave) Then Return Nothing
            Return mDal.FindBy(New CLS_IntegradorConfigInfo With {.Clave = Clave}).FirstOrDefault
        End Function

        ''' <summary>Adds the screen (Id 0) or rewrites it; returns its Id.</summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_IntegradorConfigInfo
            If Id <= 0 Then Return Nothing
            Return mDal.FindBy(New CLS_IntegradorConfigInfo With {.Id = Id}).FirstOrDefault
        End Function

        ''' <summary>0 when there is no screen with that key.</summary>
        Public Function GetId(ByVal Clave As String) As Integer
            Dim info = GetEntityObject(Clave)
            Return If(info Is Nothing, 0, info.Id)
        End Function

        Public Function Save(ByVal Integrador As CLS_IntegradorConfigInfo) As Integer
            If Integrador.Id > 0 Then mDal.Update(Integrador) Else mDal.Insert(Integrador)
            Return Integrador.Id
        End Function

    End Class

End Namespace
