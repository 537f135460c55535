' Plain data holder for a tax-receipt record (UUID, series, folio, issuer and receiver RFC and
' name, subtotal, IVA, total, XML), plus the storage column names of its fields and the allowed
' values for its Origen field. OrigenDatos.Exist checks an Origen string against those allowed
' values.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks


Namespace eBook.BusinessLayer.DefaultBooks

    ''' <summary>
    ''' Properties are populated elsewhere; the class itself does no validation.
    ''' </summary>
    Public Class CLS_gMaestraInfo

        Public Property ID As Integer
        Public Property Cancelado As Boolean
        Public Property Moneda As String
        Public Property Año As Integer
        Public Property Mes As String
        Public Property AgrupacionId As Integer
        Public Property TipoComprobante As String
        ''' <summary>
        ''' The stamping date is kept as text, not as a Date.
        ''' </summary>
        Public Property FechaTimbrado As String
        Public Property Origen As String
        Public Property uuid As String
        Public Property Serie As String
        Public Property Folio As String
        Public Property RFCEmisor As String
        Public Property RFCReceptor As String
        Public Property RazonSocialEmisor As String
        Public Property RazonSocialReceptor As String
        Public Property Subtotal As Double
        Public Property Iva As Double
        Public Property Total As Double
        Public Property XML As String
        Public Property IdPDF As Integer
        Public Property IdGrupoXMLs As Integer

        ''' <summary>
        ''' Column names used in storage for the properties above; most match the property names.
        ''' </summary>
        Public Class DataBaseFieldName
            ''' <summary>
            ''' ID is stored in the Num_Doc column, not in a column named Id.
            ''' </summary>
            Public Const Id As String = "Num_Doc"
            Public Const IdPDF As String = "IdPDF"
            Public Const AgrupacionId As String = "AgrupacionId"
            ''' <summary>
            ''' Año is stored as Anio, a column name without the ñ.
            ''' </summary>
            Public Const Año As String = "Anio"
            Public Const Mes As String = "Mes"
            Public Const Cancelado As String = "Cancelado"
            Public Const FechaTimbrado As String = "FechaTimbrado"
            Public Const Origen As String = "Origen"
            Public Const uuid As String = "UUID"
            Public Const Serie As String = "Serie"
            Public Const Folio As String = "Folio"
            Public Const RFCEmisor As String = "RFCEmisor"
            Public Const RFCReceptor As String = "RFCReceptor"
            Public Const RazonSocialEmisor As String = "RazonSocialEmisor"
            Public Const RazonSocialReceptor As String = "RazonSocialReceptor"
            Public Const Subtotal As String = "Subtotal"
            Public Const Iva As String = "Iva"
            Public Const Total As String = "Total"
            Public Const XML As String = "Xml"
            Public Const TipoComprobante As String = "TipoComprobante"
            Public Const Moneda As String = "Moneda"
        End Class

        ''' <summary>
        ''' Allowed Origen labels; each constant's value is the text stored and compared, not its
        ''' name.
        ''' </summary>
        Public Class OrigenDatos
            Public Const Facturak As String = "Clientes"
            Public Const ValidaNET As String = "Proveedores"
            Public Const ReciboNET As String = "Recibos de Nómina"

            ''' <summary>
            ''' Case-insensitive membership test: both sides are upper-cased before comparing, so
            ''' "proveedores" matches ValidaNET and returns True. Origen must not be Nothing,
            ''' because ToUpper is called on it.
            ''' </summary>
            Public Shared Function Exist(Origen As String) As Boolean
                Select Case Origen.ToUpper
                    Case OrigenDatos.ValidaNET.ToUpper
                        Return True
                    Case OrigenDatos.Facturak.ToUpper
                        Return True
                    Case OrigenDatos.ReciboNET.ToUpper
                        Return True
                    ' Any other text, including an empty string, returns False.
                    Case Else
                        Return False
                End Select
            End Function
        End Class

    End Class
End Namespace
