' Defines the RH_Prog_Sist book as a CLS_InternalBook subclass whose GetTemplateFieldStruct
' returns a fresh collection of three field descriptors in one column at X 5. Rows step 20 in Y
' (5, 25, 45) and 4 in TabIndex (0, 4, 8). Only the first field, Fac_Org, is mandatory. The book
' name appears once as a constant and twice as separate identical literals, and all three must
' stay equal.
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Format
Imports LORVAVEX.MINETRA.SystemFramework
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.InternalBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer

Namespace eBook.BusinessLayer
    Public Class CLS_RH_Programas
        Inherits CLS_InternalBook


#Region " PRIVATES "
        Public Const m_BookName As String = "RH_Prog_Sist"
#End Region

        ''' <summary>
        ''' Shared form of the book name. It returns its own literal rather than m_BookName.
        ''' </summary>
        Shared Function getBookName() As String


            getBookName = "RH_Prog_Sist"
        End Function

        ReadOnly Property BookName() As String
            Get
                BookName = "RH_Prog_Sist"
            End Get
        End Property
        ''' <summary>
        ''' Makes a new collection on each call. The three Add calls fix both the order of the list
        ''' and its tab order.
        ''' </summary>
        Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection

            Try
                GetTemplateFieldStruct = Nothing
                Dim RetCollection As New CLS_Template_Field_Collection
                Dim RetField As CLS_Template_Fields

                RetField = New CLS_Template_Fields
                ' The only mandatory field: type Sc with length 50. The two Cc fields that follow
                ' allow 250.
                RetField.Coord_X = 5 : RetField.Coord_Y = 5 : RetField.Description = "Facultad Organizadora" : RetField.FieldName = "Fac_Org" : RetField.FieldType = "Sc" : RetField.isMandatory = True : RetField.Length = 50 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 0
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                RetField.Coord_X = 5 : RetField.Coord_Y = 25 : RetField.Description = "Facultad" : RetField.FieldName = "Facultad" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 250 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 4
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                RetField.Coord_X = 5 : RetField.Coord_Y = 45 : RetField.Description = "Programa" : RetField.FieldName = "Programa" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 250 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 8
                RetCollection.Add(RetField)

                ' Set only after every field has been added. On failure the exception is logged
                ' and rethrown, so Nothing never reaches a caller.
                GetTemplateFieldStruct = RetCollection
            Catch ex As Exception
                ' Prefixes the console message with the method name so the failing book can be
                ' told apart from its sibling classes.
                Console.WriteLine("CLS_RH_Programas.getTemplateFieldStruct() " & ex.Message)
                Throw ex
            End Try
        End Function

      
    End Class
End Namespace
