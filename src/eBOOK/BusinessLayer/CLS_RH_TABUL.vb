' Defines the RH_Tabul_Sist book as a CLS_InternalBook subclass. GetTemplateFieldStruct builds a
' new collection of four descriptors in one column at X 5. Y steps 20 (5 to 65) and TabIndex steps
' 4 (0 to 12), in the order the entries are added. Two fields are mandatory, the first and the
' last, and both have type Sc and length 50. The book name is held as a constant and in two
' separate literals that must match.
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Format
Imports LORVAVEX.MINETRA.SystemFramework
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.InternalBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer

Namespace eBook.BusinessLayer
    Public Class CLS_RH_TABUL
        Inherits CLS_InternalBook


#Region " PRIVATES "
        Public Const m_BookName As String = "RH_Tabul_Sist"
#End Region

        ''' <summary>
        ''' Returns a literal copy of the name, without reading m_BookName.
        ''' </summary>
        Shared Function getBookName() As String


            getBookName = "RH_Tabul_Sist"
        End Function

        ReadOnly Property BookName() As String
            Get
                BookName = "RH_Tabul_Sist"
            End Get
        End Property
        ''' <summary>
        ''' Produces a fresh collection per call, so callers do not share entries.
        ''' </summary>
        Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection

            Try
                GetTemplateFieldStruct = Nothing
                Dim RetCollection As New CLS_Template_Field_Collection
                Dim RetField As CLS_Template_Fields

                RetField = New CLS_Template_Fields
                ' First and mandatory field: Sc, length 50, at X 5, Y 5, TabIndex 0.
                RetField.Coord_X = 5 : RetField.Coord_Y = 5 : RetField.Description = "Fecha Desvinculación" : RetField.FieldName = "Fecha_Desvinculacion" : RetField.FieldType = "Sc" : RetField.isMandatory = True : RetField.Length = 50 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 0
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                RetField.Coord_X = 5 : RetField.Coord_Y = 25 : RetField.Description = "Facultad" : RetField.FieldName = "Facultad" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 250 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 4
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                RetField.Coord_X = 5 : RetField.Coord_Y = 45 : RetField.Description = "Programa" : RetField.FieldName = "Programa" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 250 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 8
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                ' Label and field name are set independently, so this entry has the label Tipo ID
                ' Profesor under the field name Estado. It is mandatory and sits in the fourth
                ' row: Y 5 + 3 x 20 = 65, TabIndex 12.
                RetField.Coord_X = 5 : RetField.Coord_Y = 65 : RetField.Description = "Tipo ID Profesor" : RetField.FieldName = "Estado" : RetField.FieldType = "Sc" : RetField.isMandatory = True : RetField.Length = 50 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 12
                RetCollection.Add(RetField)

                ' Assigned only after all four Adds. An exception skips it and is rethrown.
                GetTemplateFieldStruct = RetCollection
            Catch ex As Exception
                ' Writes the class and method name with the exception message before rethrowing.
                Console.WriteLine("CLS_RH_TABUL.getTemplateFieldStruct() " & ex.Message)
                Throw ex
            End Try
        End Function


    End Class
End Namespace
