Namespace eBook.BusinessLayer.DefaultBooks

    ''' <summary>
    ''' The users of an outside party (a supplier's users): each row names the supplier it
    ''' belongs to in Id_Proveedor.
    ''' </summary>
    Public Class EndUser

        ''' <summary>
        ''' Builds the field layout of the supplier users book. All three fields sit in the header
        ''' section "E" at X = 5, with Y stepping by 20 (5, 25, 45) and TabIndex by 1, so they stack
        ''' in one column and tab in that order.
        ''' </summary>
        Public Shared Function EndUserFieldCollection() As CLS_Template_Field_Collection
            Dim fields As New CLS_Template_Field_Collection
            ' The supplier link is numeric and mandatory, and it sets no Length, unlike the two
            ' text fields below that set 200.
            fields.Add(New CLS_Template_Fields With {.FieldName = "Id_Proveedor", .Description = "Proveedor", .FieldType = CLS_FIELD_TYPES.NUMERO, .SectionType = "E"c,
                       .isMandatory = True, .Coord_X = 5, .Coord_Y = 5, .TabIndex = 1, .Width = 112})
            fields.Add(New CLS_Template_Fields With {.FieldName = "Nombre", .Description = "Nombre", .FieldType = CLS_FIELD_TYPES.TEXTO, .SectionType = "E"c,
                       .isMandatory = True, .Length = 200, .Coord_X = 5, .Coord_Y = 25, .TabIndex = 2, .Width = 200})
            ' Email is the only optional field here, since it does not set isMandatory, and it is
            ' flagged with IsEmail.
            fields.Add(New CLS_Template_Fields With {.FieldName = "Email", .Description = "Correo", .FieldType = CLS_FIELD_TYPES.TEXTO, .SectionType = "E"c,
                       .IsEmail = True, .Length = 200, .Coord_X = 5, .Coord_Y = 45, .TabIndex = 3, .Width = 200})
            Return fields
        End Function

    End Class

End Namespace
