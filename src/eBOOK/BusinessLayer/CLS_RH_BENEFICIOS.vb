' Lists the ten field definitions of the RH_Beneficios_Sist book template, again under a name
' constant that differs from the class name. getBookName and BookName expose the constant without
' and with an instance. GetTemplateFieldStruct places every field at Coord_X 5, Coord_Y from 5 to
' 185 in steps of 20 and TabIndex from 0 to 36 in steps of 4, adding them in that order. Only
' DetalleArchivo and BENEFICIO are mandatory. Failures are printed and rethrown.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Namespace eBook.BusinessLayer
Public Class CLS_RH_BENEFICIOS
	'Hereda del libro base
	Inherits CLS_InternalBook
	'<summary>
	'Nombre logico del libro
	'</summary>
	Public Const m_BookName As String = "RH_Beneficios_Sist" 'nombre logico del libro.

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
			oField = New CLS_Template_Fields()
			With oField
				.Coord_X = 5
				.Coord_Y = 5
				.Description = "Detalle Archivo"
				.FieldName = "DetalleArchivo"
				.FieldType = FieldTypeEnum.Texto
				.isMandatory = True
				.Length = 50
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				' tabIndex in lower case sets the same member as TabIndex in the other books,
				' since Visual Basic names are not case sensitive.
				.tabIndex = 0
			End With
			_toReturn.Add(oField)

			oField = New CLS_Template_Fields()
			With oField
				.Coord_X = 5
				.Coord_Y = 25
				.Description = "Beneficio"
				.FieldName = "BENEFICIO"
				.FieldType = FieldTypeEnum.Texto
				.isMandatory = True
				.Length = 50
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.tabIndex = 4
			End With
			_toReturn.Add(oField)

			oField = New CLS_Template_Fields()
			With oField
				.Coord_X = 5
				.Coord_Y = 45
				.Description = "Ultima Fecha Modif"
				.FieldName = "FEC_INSERT"
				' FEC_INSERT and HR_FIN_DISFRUT are the RadioButton fields, taking Letter "N" and
				' "S"; every other field has an empty Letter.
				.FieldType = FieldTypeEnum.RadioButton
				.isMandatory = False
				.Length = 50
				.Letter = "N"
				.Read_Only = False
				.SectionType = "E"
				.tabIndex = 8
			End With
			_toReturn.Add(oField)

			oField = New CLS_Template_Fields()
			With oField
				.Coord_X = 5
				.Coord_Y = 65
				.Description = "Tipo Documento"
				.FieldName = "TIPO_DOC"
				.FieldType = FieldTypeEnum.TextHelp
				.isMandatory = False
				.Length = 50
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.tabIndex = 12
			End With
			_toReturn.Add(oField)

			oField = New CLS_Template_Fields()
			With oField
				.Coord_X = 5
				.Coord_Y = 85
				.Description = "Fecha Inicial Disfrute"
				.FieldName = "FEC_INI_DISFRUT"
				' Field types vary across the date and hour fields: FEC_INI_DISFRUT is TextHelp,
				' FEC_FIN_DISFRUT and HR_INI_DISFRUT are TextArea, and HR_FIN_DISFRUT is a
				' RadioButton.
				.FieldType = FieldTypeEnum.TextHelp
				.isMandatory = False
				.Length = 50
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.tabIndex = 16
			End With
			_toReturn.Add(oField)

			oField = New CLS_Template_Fields()
			With oField
				.Coord_X = 5
				.Coord_Y = 105
				.Description = "Fecha Final Disfrute"
				.FieldName = "FEC_FIN_DISFRUT"
				.FieldType = FieldTypeEnum.TextArea
				.isMandatory = False
				.Length = 50
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.tabIndex = 20
			End With
			_toReturn.Add(oField)

			oField = New CLS_Template_Fields()
			With oField
				.Coord_X = 5
				.Coord_Y = 125
				.Description = "Hora Inicial Disfrute"
				.FieldName = "HR_INI_DISFRUT"
				.FieldType = FieldTypeEnum.TextArea
				.isMandatory = False
				.Length = 50
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.tabIndex = 24
			End With
			_toReturn.Add(oField)

			oField = New CLS_Template_Fields()
			With oField
				.Coord_X = 5
				.Coord_Y = 145
				.Description = "Hora Final Disfrute"
				.FieldName = "HR_FIN_DISFRUT"
				.FieldType = FieldTypeEnum.RadioButton
				.isMandatory = False
				.Length = 50
				.Letter = "S"
				.Read_Only = False
				.SectionType = "E"
				.tabIndex = 28
			End With
			_toReturn.Add(oField)

			oField = New CLS_Template_Fields()
			With oField
				.Coord_X = 5
				.Coord_Y = 165
				.Description = "Cargo Jerarquico (CJ)"
				.FieldName = "JERARQUIA"
				.FieldType = FieldTypeEnum.TextHelp
				.isMandatory = False
				.Length = 50
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.tabIndex = 32
			End With
			_toReturn.Add(oField)

			oField = New CLS_Template_Fields()
			With oField
				.Coord_X = 5
				.Coord_Y = 185
				.Description = "SERV_BENEF"
				.FieldName = "SERV_BENEF"
				.FieldType = FieldTypeEnum.TextHelp
				.isMandatory = False
				' SERV_BENEF is the only field allowing 250 characters, all others allow 50, and
				' its Description repeats the field name.
				.Length = 250
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.tabIndex = 36
			End With
			_toReturn.Add(oField)


		Catch ex As System.Exception
			' Prints the failure with this book's prefix and rethrows the same exception, so the
			' Return below only runs after all ten fields were added.
			Console.WriteLine("CLS_RHBENEFICIOS " & ex.Message)
            Throw ex
		End Try
		Return _toReturn
	End Function
End Class
End Namespace
