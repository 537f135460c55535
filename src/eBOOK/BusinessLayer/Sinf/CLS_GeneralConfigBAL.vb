' Reads general configuration through the data-layer field, whose connection string is set through
' ConnectionString. GetEntityObject passes data-layer errors through unchanged, while
' GetCtaBajaAldevia swallows them.
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.Sinf
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.Sinf
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks

Namespace eBook.BusinessLayer.Sinf

    ''' <summary>
    ''' Reads general configuration through the m_GeneralConfigDAL data-layer instance.
    ''' </summary>
    Public Class CLS_GeneralConfigBAL

        Private m_GeneralConfigDAL As New CLS_GeneralConfigDAL
        Public Const BookName As String = "eConfigGral"

#Region "Properties"

        Public Property ConnectionString() As String
            Get
                Return m_GeneralConfigDAL.ConnectionString
            End Get
            Set(ByVal Value As String)
                m_GeneralConfigDAL.ConnectionString = Value
            End Set
        End Property
#End Region

#Region "Constructors"

#End Region

#Region "Methods"

        Public Function GetEntityObject() As CLS_GeneralConfigInfo
            Return m_GeneralConfigDAL.GetEntityObject
        End Function

        ''' <summary>
        ''' Any exception from the data layer turns into String.Empty, so callers cannot tell a
        ''' failed read from an empty stored value.
        ''' </summary>
        Public Function GetCtaBajaAldevia() As String
            Try
                GetCtaBajaAldevia = m_GeneralConfigDAL.GetCtaBajaAldevia
            Catch ex As Exception
                GetCtaBajaAldevia = String.Empty
            End Try
        End Function

#End Region

#Region "interface implement"

#End Region

    End Class
End Namespace
