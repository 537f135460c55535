' Holds the certification-type book: a constant name exposed through a shared function and an
' instance property, plus a shared builder for its entry-form layout. The builder returns four
' field definitions in one column at X 5. Each field sits 20 units lower than the last and 4
' further along the tab order. Two of the four are mandatory: the first and the last.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer

Namespace eBook.BusinessLayer
    Public Class CLS_RH_TIPOS_CERT
        Inherits CLS_InternalBook

        ''' <summary>
        ''' As a Public Const, the name can be read without an instance and cannot change at run
        ''' time.
        ''' </summary>
        Public Const m_BookName As String = "RH_Tipos_Cert_Sist"

        Public Shared Function getBookName() As String
            Return m_BookName
        End Function

#Region "RH_Tipos_Cert_Sist"
        Public ReadOnly Property BookName() As String
            Get
                Return m_BookName
            End Get
        End Property

        ''' <summary>
        ''' Returns a new collection on every call, so changes a caller makes to it do not carry
        ''' into later calls.
        ''' </summary>
        Public Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection
            Dim templateFields As CLS_Template_Field_Collection = Nothing
            Try
                templateFields = New CLS_Template_Field_Collection()

                Dim field As New CLS_Template_Fields
                field.Coord_X = 5
                field.Coord_Y = 5
                field.Description = "Tipo de Certificación"
                field.FieldName = "TIPOCERT"
                field.FieldType = Constantes.clAlfa50
                field.isMandatory = True
                field.Length = 50
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 0
                templateFields.Add(field)

                field = New CLS_Template_Fields
                field.Coord_X = 5
                field.Coord_Y = 25
                field.Description = "Descripción"
                field.FieldName = "TIPOBENDESC"
                field.FieldType = Constantes.clAlfa250
                field.isMandatory = False
                field.Length = 250
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 4
                templateFields.Add(field)

                field = New CLS_Template_Fields
                field.Coord_X = 5
                field.Coord_Y = 45
                field.Description = "Observaciones"
                field.FieldName = "Observaciones"
                field.FieldType = Constantes.clAlfa250
                field.isMandatory = False
                field.Length = 250
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 8
                templateFields.Add(field)

                ' The fourth field from zero is n = 3, so Y = 5 + 20*3 = 65 and TabIndex = 4*3 =
                ' 12. This keeps the 20-unit and 4-step spacing of the fields above.
                field = New CLS_Template_Fields
                field.Coord_X = 5
                field.Coord_Y = 65
                field.Description = "Institución Certificadora"
                field.FieldName = "ENTIDNOMBRE"
                field.FieldType = Constantes.clAlfa250
                ' Mandatory like the first field, unlike the two optional text fields between
                ' them.
                field.isMandatory = True
                field.Length = 250
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"
                field.TabIndex = 12
                templateFields.Add(field)


                Return templateFields
            Catch ex As Exception
                ' On any failure the message is written to the console and the exception is thrown
                ' again, so no partial layout is returned.
                Console.WriteLine("GetTemplateFieldStruct >> " & ex.Message)
                Throw ex
            End Try
        End Function
#End Region
    End Class
End Namespace
