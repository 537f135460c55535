Namespace eBook.EntityObjects.DefaultBooks

    ''' <summary>Column names of the default books.</summary>
    Public Class DataBaseFieldName

        ''' <summary>The supplier book (its fields are the client book's).</summary>
        Public Class eSupplierFields
            ''' <summary>The supplier's name: the client book's "Nombre Comercial" field.</summary>
            Public Const RazonSocial As String = "CteDes"

            Public Class CFDI
                Public Const RFC As String = "RFC"
            End Class

            Public Class eSupplier_ConfigHelp
                Public Const descripcion As String = "AyudaBusquedaProveedores"
            End Class
        End Class

    End Class

End Namespace
