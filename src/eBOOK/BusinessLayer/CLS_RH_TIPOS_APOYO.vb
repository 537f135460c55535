' Defines the RH_Tipos_Ap_Sist book as a CLS_InternalBook subclass. GetTemplateFieldStruct returns
' a new three-entry collection stacked at X 5, with Y at 5, 25 and 45 and TabIndex at 0, 4 and 8.
' Only Nombre_Cont is mandatory (Sc, length 50). Facultad and Programa are both optional Cc fields
' of length 250. The name appears as a constant and as two separate literals, which must stay
' equal.
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Format
Imports LORVAVEX.MINETRA.SystemFramework
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.InternalBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer

Namespace eBook.BusinessLayer
    Public Class CLS_RH_TIPOS_APOYO
        Inherits CLS_InternalBook


#Region " PRIVATES "
        Public Const m_BookName As String = "RH_Tipos_Ap_Sist"
#End Region

        ''' <summary>
        ''' Shared accessor that repeats the name text rather than reading m_BookName.
        ''' </summary>
        Shared Function getBookName() As String


            getBookName = "RH_Tipos_Ap_Sist"
        End Function

        ReadOnly Property BookName() As String
            Get
                BookName = "RH_Tipos_Ap_Sist"
            End Get
        End Property
        ''' <summary>
        ''' Each call builds and returns its own collection. The order of the Add calls fixes both
        ''' the list order and the tab order.
        ''' </summary>
        Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection

            Try
                GetTemplateFieldStruct = Nothing
                Dim RetCollection As New CLS_Template_Field_Collection
                Dim RetField As CLS_Template_Fields

                RetField = New CLS_Template_Fields
                ' The only mandatory field, first in tab order at the top-left.
                RetField.Coord_X = 5 : RetField.Coord_Y = 5 : RetField.Description = "Nombre Del Contrato" : RetField.FieldName = "Nombre_Cont" : RetField.FieldType = "Sc" : RetField.isMandatory = True : RetField.Length = 50 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 0
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                RetField.Coord_X = 5 : RetField.Coord_Y = 25 : RetField.Description = "Facultad" : RetField.FieldName = "Facultad" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 250 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 4
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                RetField.Coord_X = 5 : RetField.Coord_Y = 45 : RetField.Description = "Programa" : RetField.FieldName = "Programa" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 250 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 8
                RetCollection.Add(RetField)

                ' Reached only after all entries are added. On failure the exception is logged and
                ' rethrown, so no Nothing result escapes.
                GetTemplateFieldStruct = RetCollection
            Catch ex As Exception
                ' Console message prefixed with this class and method name.
                Console.WriteLine("CLS_RH_TIPOS_APOYO.getTemplateFieldStruct() " & ex.Message)
                Throw ex
            End Try
        End Function
      

    End Class
End Namespace
