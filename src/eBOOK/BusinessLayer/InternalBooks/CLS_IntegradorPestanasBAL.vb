Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace eBook.BusinessLayer.InternalBooks

    ''' <summary>The tabs of the integration screens.</summary>
    Public Class CLS_IntegradorPestanasBAL

        Private ReadOnly mDal As New CLS_IntegradorPestanasDAL

        ''' <summary>Query by example.</summary>
        Public Function FindBy(ByVal Pestana As CLS_IntegradorPestanasInfo) As List(Of CLS_IntegradorPestanasInfo)
            Return mDal.FindBy(Pestana)
        End Function

        ''' <summary>Adds the tab (Id 0) or rewrites it; returns its Id.</summary>
        Public Function Save(ByVal Pestana As CLS_IntegradorPestanasInfo) As Integer
            If Pestana.Id > 0 Then mDal.Update(Pestana) Else mDal.Insert(Pestana)
            Return Pestana.Id
        End Function

    End Class

End Namespace
