Namespace eBook.DataLayer

    ''' <summary>
    ''' One field relation of a header/detail import (table HEADERDETAIL_IMPORT_FIELDCONFIG):
    ''' ConfigType HFR (import field to header field), DFR (import field to detail field) or SRC
    ''' (import field to the header field that identifies the header).
    ''' </summary>
    Public Class CLS_HeaderDetailImportFieldConfiguration
        Public Property ConfigType As String
        Public Property SourceField As String
        Public Property TargetField As String
    End Class

End Namespace
