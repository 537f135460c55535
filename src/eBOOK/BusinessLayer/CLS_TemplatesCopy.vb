Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Namespace eBook.BusinessLayer
    ''' <summary>
    ''' Form layout for the IND_CONF_HIST01 book. It has five mandatory header fields, stacked in
    ''' one column at X 5. Each row sits 20 units below the last, and each tab stop is 4 higher than
    ''' the last.
    ''' </summary>
    Public Class CLS_IND_CONF_HIST01
        Inherits CLS_InternalBook
        '---------------------------------------------------------------------------------------------------------
        Public Const m_BookName As String = "IND_CONF_HIST01"
        '---------------------------------------------------------------------------------------------------------
        Public Shared Function getBookName() As String
            ' Public Const is implicitly Shared in Visual Basic, so this Shared function can
            ' return the name without an instance. It gives the same string, "IND_CONF_HIST01", as
            ' the BookName property below, and editing the constant changes both.
            Return m_BookName
        End Function
        '---------------------------------------------------------------------------------------------------------
        Public ReadOnly Property BookName As String
            Get
                ' This instance property serves callers that hold a CLS_IND_CONF_HIST01 object. It
                ' reads the same constant as getBookName, so the two can never disagree on the
                ' book name.
                Return m_BookName
            End Get
        End Property
        '---------------------------------------------------------------------------------------------------------
        Public Shared Function GetTemplateFieldStruct() As LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
            ' l_Template is declared outside the Try so that it is in scope for the whole method.
            ' It receives a real collection on the first line inside the Try, before any field is
            ' added.
            Dim l_Template As LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection = Nothing
            Try
                ' Each call creates a new collection and new field objects. Two calls therefore
                ' share nothing, and a caller that edits the result does not change what the next
                ' call returns.
                l_Template = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
                'Creo la estructura del template
                Dim field As CLS_Template_Fields = Nothing
                'Lista Tipo DropDownList
                '########################################################################################
                '# AQUI AGREGO LOS CAMPOS DE ENCABEZADO
                '########################################################################################
                field = New CLS_Template_Fields()
                ' Rows follow Coord_Y = 5 + 20 * row and TabIndex = 4 * row. For example, the row
                ' at Y 85 is row 4, with tab 16. Keep both steps in line when inserting a field,
                ' or tab order will no longer match screen order.
                field.Coord_X = 5
                ' This is row 0 of the column: 5 + 20 * 0 gives Y 5, and 4 * 0 gives tab 0. It is
                ' the first stop in the tab sequence.
                field.Coord_Y = 5
                ' Description and FieldName are set separately. Here Description holds the words
                ' with spaces and FieldName holds them joined by underscores, so renaming one does
                ' not rename the other.
                field.Description = "No de Envio"
                field.FieldName = "No_de_Envio"
                field.FieldType = CLS_Template_Fields.TipoCaracter
                ' All five rows of this book are mandatory. No field in IND_CONF_HIST01 sets
                ' isMandatory to False.
                field.isMandatory = True
                ' A character field takes Length 50, and the memo row further down takes 250.
                field.Length = 50
                ' An empty letter marks a field that is not a selection list. In this file, only
                ' TipoDropDownList entries receive a letter.
                field.Letter = String.Empty
                ' Every field in every book of this file sets Read_Only to False, so no entry here
                ' is built as display-only.
                field.Read_Only = False
                ' "E" is a Char literal, not a string. Every field in this file uses section "E",
                ' including the selection lists further down.
                field.SectionType = "E"c
                field.TabIndex = 0
                ' Entries are appended top to bottom, which is also tab order. In this book, tab 4
                ' * n belongs to the entry added at position n, counting from 0.
                l_Template.Add(field)
                ' The shared variable is pointed at a fresh CLS_Template_Fields before each entry.
                ' Every property is then assigned again in full, so no value is carried over from
                ' the entry added just before.
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                ' Row 1: 5 + 20 * 1 = 25 for Y, and 4 * 1 = 4 for the tab.
                field.Coord_Y = 25
                field.Description = "Empresa"
                ' The label reads Empresa but the FieldName is En_nombre; the two words differ.
                ' CLS_IND_CONF_HIST02 puts Nombre in this same row at Y 25 and tab 4.
                field.FieldName = "En_nombre"
                field.FieldType = CLS_Template_Fields.TipoCaracter
                field.isMandatory = True
                field.Length = 50
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 4
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                ' Row 2: Y 5 + 20 * 2 = 45, tab 8. It is the only memo in this book.
                field.Coord_Y = 45
                field.Description = "Ultimo contacto"
                field.FieldName = "Ultimo_contacto"
                ' Memo fields take Length 250. Character and list fields take 50 throughout this
                ' file.
                field.FieldType = CLS_Template_Fields.TipoMemo
                field.isMandatory = True
                field.Length = 250
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 8
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                field.Coord_Y = 65
                field.Description = "Fecha Hora Contacto"
                ' Fecha_Hora_Contacto uses TipoCaracter with Length 50, the same type as the plain
                ' text rows, rather than a type of its own.
                field.FieldName = "Fecha_Hora_Contacto"
                field.FieldType = CLS_Template_Fields.TipoCaracter
                field.isMandatory = True
                field.Length = 50
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 12
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                ' Y 85 is the bottom row of this book's column. A sixth field would continue the
                ' formula at Y 105, tab 20.
                field.Coord_Y = 85
                field.Description = "Siguiente acci¢n"
                field.FieldName = "Siguiente_accion"
                field.FieldType = CLS_Template_Fields.TipoCaracter
                field.isMandatory = True
                field.Length = 50
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 16
                ' This is the fifth and last Add, so the returned collection holds five entries in
                ' screen order.
                l_Template.Add(field)

                ' The return sits inside the Try, so the caller receives the collection only after
                ' every field has been added.
                Return l_Template
            Catch ex As Exception
                ' The message is written to the console and the exception is thrown again, so a
                ' failure never hands back a partial or empty template.
                Console.WriteLine("GetTemplateFieldStruct: " & ex.Message)
                Throw ex
            End Try
        End Function
    End Class
    ''' <summary>
    ''' Same layout as IND_CONF_HIST01, except the second row is labelled and named Nombre instead
    ''' of Empresa/En_nombre.
    ''' </summary>
    Public Class CLS_IND_CONF_HIST02
        Inherits CLS_InternalBook
        '---------------------------------------------------------------------------------------------------------
        Public Const m_BookName As String = "IND_CONF_HIST02"
        '---------------------------------------------------------------------------------------------------------
        Public Shared Function getBookName() As String
            ' This class has its own Public Const m_BookName, so the same member name holds
            ' "IND_CONF_HIST02" here and a different string in each other class.
            Return m_BookName
        End Function
        '---------------------------------------------------------------------------------------------------------
        Public ReadOnly Property BookName As String
            Get
                ' The property returns the same constant as getBookName, so instance and Shared
                ' callers get identical text.
                Return m_BookName
            End Get
        End Property
        '---------------------------------------------------------------------------------------------------------
        Public Shared Function GetTemplateFieldStruct() As LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
            Dim l_Template As LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection = Nothing
            Try
                ' This method builds its own collection and does not call CLS_IND_CONF_HIST01.
                ' Four rows are identical to that book, but editing one layout leaves the other
                ' unchanged.
                l_Template = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
                'Creo la estructura del template
                Dim field As CLS_Template_Fields = Nothing
                'Lista Tipo DropDownList
                '########################################################################################
                '# AQUI AGREGO LOS CAMPOS DE ENCABEZADO
                '########################################################################################
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                ' Row 0 uses the same values as in IND_CONF_HIST01: Y 5, tab 0, mandatory
                ' character field of Length 50.
                field.Coord_Y = 5
                field.Description = "No de Envio"
                field.FieldName = "No_de_Envio"
                field.FieldType = CLS_Template_Fields.TipoCaracter
                field.isMandatory = True
                field.Length = 50
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 0
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                ' Row 1: Y 25, tab 4. This is the only row whose values differ from
                ' IND_CONF_HIST01.
                field.Coord_Y = 25
                field.Description = "Nombre"
                ' Here the Description and the FieldName are both Nombre, whereas the matching row
                ' of IND_CONF_HIST01 uses different words for the two.
                field.FieldName = "Nombre"
                field.FieldType = CLS_Template_Fields.TipoCaracter
                field.isMandatory = True
                field.Length = 50
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 4
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                field.Coord_Y = 45
                field.Description = "Ultimo contacto"
                field.FieldName = "Ultimo_contacto"
                ' The memo row keeps Length 250, in line with the memo rule noted in
                ' IND_CONF_HIST01.
                field.FieldType = CLS_Template_Fields.TipoMemo
                field.isMandatory = True
                field.Length = 250
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 8
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                field.Coord_Y = 65
                field.Description = "Fecha Hora Contacto"
                field.FieldName = "Fecha_Hora_Contacto"
                field.FieldType = CLS_Template_Fields.TipoCaracter
                field.isMandatory = True
                field.Length = 50
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 12
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                ' Row 4 at Y 85 with tab 16 closes the column, as in IND_CONF_HIST01.
                field.Coord_Y = 85
                field.Description = "Siguiente acci¢n"
                field.FieldName = "Siguiente_accion"
                field.FieldType = CLS_Template_Fields.TipoCaracter
                field.isMandatory = True
                field.Length = 50
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 16
                l_Template.Add(field)

                ' The method returns five entries, added in the same order as their tab stops 0,
                ' 4, 8, 12 and 16.
                Return l_Template
            Catch ex As Exception
                ' The console prefix is the same text in all six classes of this file; only
                ' ex.Message changes from one failure to another.
                Console.WriteLine("GetTemplateFieldStruct: " & ex.Message)
                Throw ex
            End Try
        End Function
    End Class
    ''' <summary>
    ''' Fields begin at row 2 (Y 45, tab 8), so the first two row positions in the column stay
    ''' empty.
    ''' </summary>
    Public Class CLS_IND_CONF_HIST3
        Inherits CLS_InternalBook
        '---------------------------------------------------------------------------------------------------------
        Public Const m_BookName As String = "IND_CONF_HIST3"
        '---------------------------------------------------------------------------------------------------------
        Public Shared Function getBookName() As String
            ' The constant is "IND_CONF_HIST3", without the zero that the two books above carry in
            ' their numbers. Both getBookName and BookName return this exact string.
            Return m_BookName
        End Function
        '---------------------------------------------------------------------------------------------------------
        Public ReadOnly Property BookName As String
            Get
                Return m_BookName
            End Get
        End Property
        '---------------------------------------------------------------------------------------------------------
        Public Shared Function GetTemplateFieldStruct() As LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
            Dim l_Template As LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection = Nothing
            Try
                ' The collection receives four entries, all memo fields with Length 250 and all
                ' mandatory.
                l_Template = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
                'Creo la estructura del template
                Dim field As CLS_Template_Fields = Nothing
                'Lista Tipo DropDownList
                '########################################################################################
                '# AQUI AGREGO LOS CAMPOS DE ENCABEZADO
                '########################################################################################
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                ' Row 2 by the shared formula: 5 + 20 * 2 = 45 for Y, and tab 4 * 2 = 8.
                field.Coord_Y = 45
                field.Description = "Características del servicio/Producto"
                field.FieldName = "caracteristicas_servicio"
                ' Every field in this book is TipoMemo, so every Length here is 250 and every
                ' Letter is empty.
                field.FieldType = CLS_Template_Fields.TipoMemo
                field.isMandatory = True
                field.Length = 250
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 8
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                ' Row 3: Y 65, tab 12. Proximo_Paso also appears in IND_EMBUDO, but that is a
                ' separate builder with its own row and tab.
                field.Coord_Y = 65
                field.Description = "Próximo paso"
                field.FieldName = "Proximo_Paso"
                field.FieldType = CLS_Template_Fields.TipoMemo
                field.isMandatory = True
                field.Length = 250
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 12
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                ' Row 4: Y 85, tab 16. Excepcion_etapas is mandatory in this book but optional in
                ' IND_EMBUDO and IND_HIST_EMBUDO.
                field.Coord_Y = 85
                field.Description = "Excepción de las etapas"
                field.FieldName = "Excepcion_etapas"
                field.FieldType = CLS_Template_Fields.TipoMemo
                field.isMandatory = True
                field.Length = 250
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 16
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                ' The Y step still holds here: 5 + 20 * 5 = 105 places this field directly below
                ' the Y 85 row.
                field.Coord_Y = 105
                field.Description = "Descripción del servicio/Producto"
                field.FieldName = "Descripcion_servicio"
                field.FieldType = CLS_Template_Fields.TipoMemo
                field.isMandatory = True
                field.Length = 250
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                ' This tab stop is 18, only two past the previous one, so the row formula does not
                ' give this entry's tab. Any field inserted before it must take a tab between 16
                ' and 18.
                field.TabIndex = 18
                l_Template.Add(field)
                ' Four entries are returned, with tab stops 8, 12, 16 and 18 in order of addition.
                Return l_Template
            Catch ex As Exception
                Console.WriteLine("GetTemplateFieldStruct: " & ex.Message)
                Throw ex
            End Try
        End Function
    End Class
    ''' <summary>
    ''' Sales funnel book. Six text and memo fields fill the left column, followed by a
    ''' selection-list area in two columns at X 305 and X 505.
    ''' </summary>
    Public Class CLS_IND_EMBUDO
        Inherits CLS_InternalBook
        '---------------------------------------------------------------------------------------------------------
        Public Const m_BookName As String = "IND_EMBUDO"
        '---------------------------------------------------------------------------------------------------------
        Public Shared Function getBookName() As String
            ' Returns "IND_EMBUDO", the same constant read by the BookName property.
            Return m_BookName
        End Function
        '---------------------------------------------------------------------------------------------------------
        Public ReadOnly Property BookName As String
            Get
                Return m_BookName
            End Get
        End Property
        '---------------------------------------------------------------------------------------------------------
        Public Shared Function GetTemplateFieldStruct() As LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
            Dim l_Template As LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection = Nothing
            Try
                ' This book builds 18 entries: six in the left column, ten in list column 1 and
                ' two in list column 2. Each entry's tab is four times its position in order of
                ' addition, so the eighteenth entry, at position 17, gets tab 68.
                l_Template = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
                'Creo la estructura del template
                Dim field As CLS_Template_Fields = Nothing
                'Lista Tipo DropDownList
                '########################################################################################
                '# AQUI AGREGO LOS CAMPOS DE ENCABEZADO
                '########################################################################################
                field = New CLS_Template_Fields()
                ' Columns sit at X 5, 305 and 505. The text column gets 300 units before the lists
                ' start, and the two list columns are 200 apart.
                field.Coord_X = 5
                ' Row 0 of the left column: Y 5, tab 0. The list columns also start at Y 5, so
                ' Propiedades/Clasificacion and prueba_5 share this row.
                field.Coord_Y = 5
                field.Description = "Mekanismo"
                field.FieldName = "Mekanismo"
                field.FieldType = CLS_Template_Fields.TipoCaracter
                ' The first four left-column rows are mandatory: Mekanismo, Servicio_Producto,
                ' caracteristicas_servicio and Proximo_Paso.
                field.isMandatory = True
                field.Length = 50
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 0
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                field.Coord_Y = 25
                field.Description = "Servicio/Producto"
                field.FieldName = "Servicio_Producto"
                field.FieldType = CLS_Template_Fields.TipoCaracter
                field.isMandatory = True
                field.Length = 50
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 4
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                ' Row 2: Y 45, tab 8. From this row on, the left column switches from TipoCaracter
                ' to TipoMemo.
                field.Coord_Y = 45
                field.Description = "Características del servicio/Producto"
                field.FieldName = "caracteristicas_servicio"
                field.FieldType = CLS_Template_Fields.TipoMemo
                field.isMandatory = True
                field.Length = 250
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 8
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                field.Coord_Y = 65
                field.Description = "Próximo paso"
                field.FieldName = "Proximo_Paso"
                field.FieldType = CLS_Template_Fields.TipoMemo
                field.isMandatory = True
                field.Length = 250
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 12
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                field.Coord_Y = 85
                field.Description = "Excepción de las etapas"
                field.FieldName = "Excepcion_etapas"
                field.FieldType = CLS_Template_Fields.TipoMemo
                ' Excepcion_etapas and Beneficios are optional in this book, while the four rows
                ' above them are mandatory.
                field.isMandatory = False
                field.Length = 250
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 16
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                ' Y 105 and tab 20 both follow the row formula for row 5. In IND_CONF_HIST3, the
                ' field at Y 105 takes tab 18 instead.
                field.Coord_Y = 105
                field.Description = "Beneficios"
                field.FieldName = "Beneficios"
                field.FieldType = CLS_Template_Fields.TipoMemo
                ' Beneficios is optional. It is the last left-column entry and the last entry
                ' before the list area.
                field.isMandatory = False
                field.Length = 250
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 20
                l_Template.Add(field)

                '########################################################################################
                '# LISTAS DE SELECCION
                'LISTAS, COLUMNA 1
                field = New CLS_Template_Fields()
                ' The list area continues the tab sequence at 24, right after Beneficios at 20.
                ' Tabbing therefore runs down the left column first, then down each list column in
                ' turn.
                field.Coord_X = 305
                ' The list column starts again at the top, Y 5. Its rows line up with the left
                ' column: row n sits at 5 + 20 * n in both.
                field.Coord_Y = 5
                field.Description = "Propiedades/Clasificacion"
                ' Only the FieldName carries the G97_ prefix; the Description,
                ' Propiedades/Clasificacion, does not.
                field.FieldName = "G97_Propiedades_Clasificacion"
                ' This first entry in the list column is a memo with no letter, so lettering
                ' starts at the next row with A.
                field.FieldType = CLS_Template_Fields.TipoMemo
                ' Every entry from here to the end of this method is optional, including this memo
                ' and all eleven lists.
                field.isMandatory = False
                ' Although it sits in the list column, this entry is a memo and so takes Length
                ' 250 rather than the 50 used by the lists.
                field.Length = 250
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 24
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 305
                field.Coord_Y = 25
                ' Here the Description is set to the full FieldName, prefix and underscores
                ' included, unlike the entry above.
                field.Description = "G97_Bolchevique_red"
                field.FieldName = "G97_Bolchevique_red"
                field.FieldType = CLS_Template_Fields.TipoDropDownList
                field.isMandatory = False
                ' Selection lists take Length 50, the same as character fields in this file.
                field.Length = 50
                ' Letters run A, B, C and so on in the order the lists are added, with one letter
                ' per list within this book.
                field.Letter = "A"
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 28
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 305
                field.Coord_Y = 45
                field.Description = "CIFRAS"
                field.FieldName = "CIFRAS"
                field.FieldType = CLS_Template_Fields.TipoDropDownList
                field.isMandatory = False
                field.Length = 50
                field.Letter = "B"
                field.Read_Only = False
                field.SectionType = "E"c
                ' Column 1 tabs follow 24 + 4 * row. CIFRAS is in row 2 at Y 45, so its tab is 24
                ' + 8 = 32.
                field.TabIndex = 32
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 305
                field.Coord_Y = 65
                field.Description = "DEVOLUCIONES"
                field.FieldName = "DEVOLUCIONES"
                field.FieldType = CLS_Template_Fields.TipoDropDownList
                field.isMandatory = False
                field.Length = 50
                field.Letter = "C"
                field.Read_Only = False
                field.SectionType = "E"c
                ' DEVOLUCIONES is in row 3: Y 65, tab 24 + 12 = 36.
                field.TabIndex = 36
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 305
                field.Coord_Y = 85
                field.Description = "SERVICIO"
                field.FieldName = "SERVICIO"
                field.FieldType = CLS_Template_Fields.TipoDropDownList
                field.isMandatory = False
                field.Length = 50
                field.Letter = "D"
                field.Read_Only = False
                field.SectionType = "E"c
                ' Row 4: Y 85, tab 40, letter D, the fourth list in this book.
                field.TabIndex = 40
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 305
                field.Coord_Y = 105
                field.Description = "TODOS"
                field.FieldName = "TODOS"
                field.FieldType = CLS_Template_Fields.TipoDropDownList
                field.isMandatory = False
                field.Length = 50
                field.Letter = "E"
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 44
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 305
                ' Y 125 is row 6. This is below Y 105, the left column's last row, so list column
                ' 1 runs longer than the text column beside it.
                field.Coord_Y = 125
                field.Description = "prueba 1"
                field.FieldName = "prueba_1"
                field.FieldType = CLS_Template_Fields.TipoDropDownList
                field.isMandatory = False
                field.Length = 50
                ' F is the sixth list in this book, counting from A at G97_Bolchevique_red.
                field.Letter = "F"
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 48
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 305
                field.Coord_Y = 145
                field.Description = "prueba_2"
                field.FieldName = "prueba_2"
                field.FieldType = CLS_Template_Fields.TipoDropDownList
                field.isMandatory = False
                field.Length = 50
                field.Letter = "G"
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 52
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 305
                field.Coord_Y = 165
                field.Description = "prueba_3"
                field.FieldName = "prueba_3"
                field.FieldType = CLS_Template_Fields.TipoDropDownList
                field.isMandatory = False
                field.Length = 50
                field.Letter = "H"
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 56
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 305
                ' Y 185 is row 9, the last row of column 1: 5 + 20 * 9 = 185, and its tab is 24 +
                ' 4 * 9 = 60.
                field.Coord_Y = 185
                field.Description = "prueba_4"
                field.FieldName = "prueba_4"
                field.FieldType = CLS_Template_Fields.TipoDropDownList
                field.isMandatory = False
                field.Length = 50
                field.Letter = "I"
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 60
                l_Template.Add(field)
                'LISTAS, COLUMNA 2
                field = New CLS_Template_Fields()
                ' Column 2 starts again at Y 5 and picks up the tab sequence at 64, after column 1
                ' ended at tab 60 on Y 185 (row 9: 5 + 20 * 9).
                field.Coord_X = 505
                field.Coord_Y = 5
                field.Description = "prueba_5"
                field.FieldName = "prueba_5"
                field.FieldType = CLS_Template_Fields.TipoDropDownList
                field.isMandatory = False
                field.Length = 50
                ' Lettering does not restart at the column break. J follows I, because letters
                ' count lists through the whole book and not within each column.
                field.Letter = "J"
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 64
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 505
                ' Column 2 tabs follow 64 + 4 * row. Row 1 at Y 25 gives 64 + 4 = 68, the highest
                ' tab in this book.
                field.Coord_Y = 25
                field.Description = "prueba_6"
                field.FieldName = "prueba_6"
                field.FieldType = CLS_Template_Fields.TipoDropDownList
                field.isMandatory = False
                field.Length = 50
                ' K is the eleventh and last letter in IND_EMBUDO. A list added after prueba_6
                ' would take L.
                field.Letter = "K"
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 68
                l_Template.Add(field)
                ' The returned collection holds all 18 entries, in tab order from 0 to 68.
                Return l_Template
            Catch ex As Exception
                Console.WriteLine("GetTemplateFieldStruct: " & ex.Message)
                Throw ex
            End Try
        End Function
    End Class
    ''' <summary>
    ''' Exams book with four rows in one column. Calificacion is the only selection list, and it
    ''' takes letter A because lettering starts over in each book.
    ''' </summary>
    Public Class CLS_IND_EXAMENES
        Inherits CLS_InternalBook
        '---------------------------------------------------------------------------------------------------------
        Public Const m_BookName As String = "IND_EXAMENES"
        '---------------------------------------------------------------------------------------------------------
        Public Shared Function getBookName() As String
            ' Returns "IND_EXAMENES"; BookName reads the same constant.
            Return m_BookName
        End Function
        '---------------------------------------------------------------------------------------------------------
        Public ReadOnly Property BookName As String
            Get
                Return m_BookName
            End Get
        End Property
        '---------------------------------------------------------------------------------------------------------
        Public Shared Function GetTemplateFieldStruct() As LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
            Dim l_Template As LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection = Nothing
            Try
                ' This book builds four entries in one column, at tabs 0, 4, 8 and 12.
                l_Template = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
                'Creo la estructura del template
                Dim field As CLS_Template_Fields = Nothing
                'Lista Tipo DropDownList
                '########################################################################################
                '# AQUI AGREGO LOS CAMPOS DE ENCABEZADO
                '########################################################################################
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                field.Coord_Y = 5
                field.Description = "Mekanismo"
                field.FieldName = "Mekanismo"
                ' Mekanismo and Servicio_Producto use the same rows, types and flags as the first
                ' two rows of IND_EMBUDO.
                field.FieldType = CLS_Template_Fields.TipoCaracter
                field.isMandatory = True
                field.Length = 50
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 0
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                field.Coord_Y = 25
                field.Description = "Servicio/Producto"
                field.FieldName = "Servicio_Producto"
                field.FieldType = CLS_Template_Fields.TipoCaracter
                field.isMandatory = True
                field.Length = 50
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 4
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                ' Proximo_Paso is in row 2 here but in row 3 in IND_EMBUDO. A FieldName has no
                ' fixed position across books; each builder sets its own Y and tab.
                field.Coord_Y = 45
                field.Description = "Próximo paso"
                field.FieldName = "Proximo_Paso"
                field.FieldType = CLS_Template_Fields.TipoMemo
                field.isMandatory = True
                field.Length = 250
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 8
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                field.Coord_Y = 65
                field.Description = "Calificacion"
                field.FieldName = "Calificacion"
                ' Calificacion is the only TipoDropDownList here, and so the only entry in this
                ' book with a non-empty Letter.
                field.FieldType = CLS_Template_Fields.TipoDropDownList
                ' This is the only optional row in IND_EXAMENES; the three rows above it are
                ' mandatory.
                field.isMandatory = False
                ' As a selection list it takes Length 50, like the character fields and unlike the
                ' memo above it.
                field.Length = 50
                field.Letter = "A"
                field.Read_Only = False
                field.SectionType = "E"c
                ' Row 3: Y 5 + 20 * 3 = 65, tab 12.
                field.TabIndex = 12
                l_Template.Add(field)
                Return l_Template
            Catch ex As Exception
                Console.WriteLine("GetTemplateFieldStruct: " & ex.Message)
                Throw ex
            End Try
        End Function
    End Class
    ''' <summary>
    ''' Funnel history book. It has the same left column as IND_EMBUDO, with a shorter list column:
    ''' one memo followed by four lists lettered A to D.
    ''' </summary>
    Public Class CLS_IND_HIST_EMBUDO
        Inherits CLS_InternalBook
        '---------------------------------------------------------------------------------------------------------
        Public Const m_BookName As String = "IND_HIST_EMBUDO"
        '---------------------------------------------------------------------------------------------------------
        Public Shared Function getBookName() As String
            ' Returns "IND_HIST_EMBUDO", the same constant used by BookName.
            Return m_BookName
        End Function
        '---------------------------------------------------------------------------------------------------------
        Public ReadOnly Property BookName As String
            Get
                Return m_BookName
            End Get
        End Property
        '---------------------------------------------------------------------------------------------------------
        Public Shared Function GetTemplateFieldStruct() As LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
            Dim l_Template As LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection = Nothing
            Try
                ' This book builds eleven entries: six in the left column and five in one list
                ' column. As in IND_EMBUDO, the tab equals four times the position in order of
                ' addition, so the last entry, at position 10, gets tab 40.
                l_Template = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
                'Creo la estructura del template
                Dim field As CLS_Template_Fields = Nothing
                'Lista Tipo DropDownList
                '########################################################################################
                '# AQUI AGREGO LOS CAMPOS DE ENCABEZADO
                '########################################################################################
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                ' The left column matches IND_EMBUDO row for row: the same FieldNames, types,
                ' lengths, mandatory flags and tab stops 0 to 20. It is built separately, so
                ' changes must be made in both classes to keep them equal.
                field.Coord_Y = 5
                field.Description = "Mekanismo"
                field.FieldName = "Mekanismo"
                field.FieldType = CLS_Template_Fields.TipoCaracter
                field.isMandatory = True
                field.Length = 50
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 0
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                field.Coord_Y = 25
                field.Description = "Servicio/Producto"
                field.FieldName = "Servicio_Producto"
                field.FieldType = CLS_Template_Fields.TipoCaracter
                field.isMandatory = True
                field.Length = 50
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 4
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                field.Coord_Y = 45
                field.Description = "Características del servicio/Producto"
                field.FieldName = "caracteristicas_servicio"
                field.FieldType = CLS_Template_Fields.TipoMemo
                field.isMandatory = True
                field.Length = 250
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 8
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                field.Coord_Y = 65
                field.Description = "Próximo paso"
                field.FieldName = "Proximo_Paso"
                field.FieldType = CLS_Template_Fields.TipoMemo
                field.isMandatory = True
                field.Length = 250
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 12
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                field.Coord_Y = 85
                field.Description = "Excepción de las etapas"
                field.FieldName = "Excepcion_etapas"
                field.FieldType = CLS_Template_Fields.TipoMemo
                ' As in IND_EMBUDO, Excepcion_etapas and Beneficios are optional here while the
                ' rows above them are mandatory.
                field.isMandatory = False
                field.Length = 250
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 16
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 5
                field.Coord_Y = 105
                field.Description = "Beneficios"
                field.FieldName = "Beneficios"
                field.FieldType = CLS_Template_Fields.TipoMemo
                field.isMandatory = False
                field.Length = 250
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 20
                l_Template.Add(field)

                '########################################################################################
                '# LISTAS DE SELECCION
                'LISTAS, COLUMNA 1
                field = New CLS_Template_Fields()
                ' This list column follows the same rule as IND_EMBUDO. Tab 24 continues from
                ' Beneficios, and the memo in row 0 carries no letter, so Idea Principal takes A.
                field.Coord_X = 305
                ' The list column again starts at Y 5, beside Mekanismo, with the no-letter memo
                ' in row 0.
                field.Coord_Y = 5
                field.Description = "Propiedades/Clasificacion"
                ' The FieldName and Description match the first list-column entry of IND_EMBUDO.
                field.FieldName = "G97_Propiedades_Clasificacion"
                field.FieldType = CLS_Template_Fields.TipoMemo
                field.isMandatory = False
                field.Length = 250
                field.Letter = String.Empty
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 24
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 305
                field.Coord_Y = 25
                field.Description = "Idea Principal"
                ' The FieldName carries the G97_ prefix but the Description, Idea Principal, does
                ' not. This differs from row 1 of IND_EMBUDO, where both are G97_Bolchevique_red.
                field.FieldName = "G97_Idea_Principal"
                field.FieldType = CLS_Template_Fields.TipoDropDownList
                field.isMandatory = False
                field.Length = 50
                field.Letter = "A"
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 28
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 305
                field.Coord_Y = 45
                field.Description = "CIFRAS"
                ' CIFRAS takes letter B and tab 32 here, the same as in IND_EMBUDO.
                field.FieldName = "CIFRAS"
                field.FieldType = CLS_Template_Fields.TipoDropDownList
                field.isMandatory = False
                field.Length = 50
                field.Letter = "B"
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 32
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 305
                field.Coord_Y = 65
                field.Description = "Ubicacion"
                ' Letter C belongs to Ubicacion here but to DEVOLUCIONES in IND_EMBUDO, so a
                ' letter alone does not identify one FieldName across books.
                field.FieldName = "Ubicacion"
                field.FieldType = CLS_Template_Fields.TipoDropDownList
                field.isMandatory = False
                field.Length = 50
                field.Letter = "C"
                field.Read_Only = False
                field.SectionType = "E"c
                ' Row 3 of the list column: Y 65, tab 24 + 4 * 3 = 36.
                field.TabIndex = 36
                l_Template.Add(field)
                field = New CLS_Template_Fields()
                field.Coord_X = 305
                field.Coord_Y = 85
                field.Description = "Control"
                field.FieldName = "Control"
                field.FieldType = CLS_Template_Fields.TipoDropDownList
                field.isMandatory = False
                field.Length = 50
                ' D is the last letter in this book. A further list would take E, at Y 105 and tab
                ' 44.
                field.Letter = "D"
                field.Read_Only = False
                field.SectionType = "E"c
                field.TabIndex = 40
                l_Template.Add(field)
                ' The method returns eleven entries, in tab order from 0 to 40.
                Return l_Template
            Catch ex As Exception
                Console.WriteLine("GetTemplateFieldStruct: " & ex.Message)
                Throw ex
            End Try
        End Function
    End Class
End Namespace
