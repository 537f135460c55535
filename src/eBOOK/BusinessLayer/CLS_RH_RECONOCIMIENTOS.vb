' Defines the RH_Rec_Sist book as a CLS_InternalBook subclass. GetTemplateFieldStruct builds a new
' collection of four field descriptors in a single column at X 5. Y steps 20 (5, 25, 45, 65) and
' TabIndex steps 4 (0, 4, 8, 12), in the same order as the Add calls. Only Nombre_Prof is
' mandatory, and Fecha_Rec is the one field with type code Dt. The constant and the two name
' accessors each hold their own copy of the name, so they must be kept equal.
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Format
Imports LORVAVEX.MINETRA.SystemFramework
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.InternalBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer

Namespace eBook.BusinessLayer
    Public Class CLS_RH_RECONOCIMIENTOS
        Inherits CLS_InternalBook


#Region " PRIVATES "
        Public Const m_BookName As String = "RH_Rec_Sist"
#End Region

        ''' <summary>
        ''' Returns the name from its own literal, without reading m_BookName.
        ''' </summary>
        Shared Function getBookName() As String


            getBookName = "RH_Rec_Sist"
        End Function

        ReadOnly Property BookName() As String
            Get
                BookName = "RH_Rec_Sist"
            End Get
        End Property
        ''' <summary>
        ''' Returns a fresh collection on every call, so callers do not share entries.
        ''' </summary>
        Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection

            Try
                GetTemplateFieldStruct = Nothing
                Dim RetCollection As New CLS_Template_Field_Collection
                Dim RetField As CLS_Template_Fields

                RetField = New CLS_Template_Fields
                ' First and only mandatory field: Sc, length 50, at the top-left (X 5, Y 5).
                RetField.Coord_X = 5 : RetField.Coord_Y = 5 : RetField.Description = "Nombre Profesor" : RetField.FieldName = "Nombre_Prof" : RetField.FieldType = "Sc" : RetField.isMandatory = True : RetField.Length = 50 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 0
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                RetField.Coord_X = 5 : RetField.Coord_Y = 25 : RetField.Description = "Tipo de reconocimiento" : RetField.FieldName = "Tipo_Rec" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 250 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 4
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                ' The only Dt field in this book, at row 3: Y 5 + 2 x 20 = 45, TabIndex 8.
                RetField.Coord_X = 5 : RetField.Coord_Y = 45 : RetField.Description = "Fecha de reconocimiento" : RetField.FieldName = "Fecha_Rec" : RetField.FieldType = "Dt" : RetField.isMandatory = False : RetField.Length = 50 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 8
                RetCollection.Add(RetField)

                RetField = New CLS_Template_Fields
                ' Last row: Y 65, TabIndex 12. It is a Cc field with length 250, like Tipo_Rec.
                RetField.Coord_X = 5 : RetField.Coord_Y = 65 : RetField.Description = "Comentarios" : RetField.FieldName = "Comentarios" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 250 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 12
                RetCollection.Add(RetField)

                ' Reached only after all four Adds succeed. Any exception skips this line, is
                ' logged, and is then rethrown.
                GetTemplateFieldStruct = RetCollection
            Catch ex As Exception
                ' The console line names this class and method before the exception text.
                Console.WriteLine("CLS_RH_RECONOCIMIENTOS.getTemplateFieldStruct() " & ex.Message)
                Throw ex
            End Try
        End Function

    End Class
End Namespace
