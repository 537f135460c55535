Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Namespace eBook.BusinessLayer
''' <summary>
''' Layout of the RH_Aut_Prof book, with two mandatory text fields.
''' </summary>
Public Class CLS_RH_AUT_PROF
	'Hereda del libro base
	Inherits CLS_InternalBook
	'<summary>
	'Nombre logico del libro
	'</summary>
	Public Const m_BookName As String = "RH_Aut_Prof" 'nombre logico del libro.

	Public Shared Function getBookName() As String
		Return m_BookName
	End Function


	'<summary>
	'Propiedades del libro
	'</summary>
	Public ReadOnly Property BookName() As String
		Get
			Return m_BookName
		End Get
	End Property

	'<summary>
	'Retorna un arreglo de objetos CLS_Template_Fields que especifica los campos de la
	'planatilla del libro
	'</summary>
	Public Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection
		Dim _toReturn As CLS_Template_Field_Collection = Nothing
		Dim oField As CLS_Template_Fields = Nothing
		Try
			_toReturn = New CLS_Template_Field_Collection()
			' The fields fill the first two grid slots: Y 5 and 25, with TabIndex 0 and 4.
			oField = New CLS_Template_Fields()
			With oField
				.Coord_X = 5
				.Coord_Y = 5
				.Description = "Codigo"
				.FieldName = "CodPersona"
				.FieldType = FieldTypeEnum.Texto
				.isMandatory = True
				.Length = 50
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 0
			End With
			_toReturn.Add(oField)

			oField = New CLS_Template_Fields()
			With oField
				.Coord_X = 5
				.Coord_Y = 25
				.Description = "Usuario"
				.FieldName = "Usuario"
				.FieldType = FieldTypeEnum.Texto
				.isMandatory = True
				.Length = 50
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 4
			End With
			_toReturn.Add(oField)


		Catch ex As System.Exception
			' Logs and rethrows, so a failure never returns a partly filled collection.
			Console.WriteLine("TEMPLATE ERROR " & ex.Message)
			Throw ex
		End Try
		Return _toReturn
	End Function
End Class
End Namespace
