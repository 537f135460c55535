' Gives a book a constant name, reachable statically or from an instance, and a shared builder for
' a two-field entry form. The layout matches CLS_RH_USER_CAMPUS field for field; only the book
' name differs.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer

Namespace eBook.BusinessLayer
	Public Class CLS_RH_USER_SECC
		Inherits CLS_InternalBook

		''' <summary>
		''' This name is the only value that sets this class apart from CLS_RH_USER_CAMPUS.
		''' </summary>
		Public Const m_BookName As String = "RH_UserSecc_Sist"

		Public Shared Function getBookName() As String
			Return m_BookName
		End Function

#Region "RH_UserSecc_Sist"
		Public ReadOnly Property BookName() As String
			Get
				Return m_BookName
			End Get
		End Property

		''' <summary>
		''' Both fields are mandatory and 50 long; a failure is logged to the console and rethrown.
		''' </summary>
		Public Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection
			Dim templateFields As CLS_Template_Field_Collection = Nothing
			Try
				templateFields = New CLS_Template_Field_Collection()

				Dim field As New CLS_Template_Fields
				field.Coord_X = 5
				field.Coord_Y = 5
				field.Description = "Usuario MIT"
				field.FieldName = "MIT_USER"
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
				field.Description = "Campus"
				field.FieldName = "CAMPUSNOMBRE"
				field.FieldType = Constantes.clAlfa50
				field.isMandatory = True
				field.Length = 50
				field.Letter = String.Empty
				field.Read_Only = False
				field.SectionType = "E"
				field.TabIndex = 4
				templateFields.Add(field)

				Return templateFields
			Catch ex As Exception
				Console.WriteLine("GetTemplateFieldStruct >> " & ex.Message)
				Throw ex
			End Try
		End Function
#End Region
	End Class
End Namespace
