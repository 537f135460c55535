' Describes the field-configuration book used alongside the policy book: fixed name, description,
' version and header flag, plus the layout of its header fields. There are no data operations
' here; everything comes from the members declared below, through IInternalBook.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Namespace eBook.BusinessLayer.InternalBooks
    ''' <summary>
    ''' Only metadata and a field template, with no data layer held. The field rows themselves are
    ''' saved through CLS_PolicyBAL.
    ''' </summary>
    Public Class CLS_PolicyFieldConfigBAL
        Inherits CLS_InternalBook
        Implements IInternalBook

        Public Const m_FixedTableName As Boolean = True

        ''' <summary>
        ''' BookName and BookDescription return the same text.
        ''' </summary>
        Public ReadOnly Property BookName As String Implements IInternalBook.BookName
            Get
                Return "Libro Interno de Configuración de Pólizas (Campos)"
            End Get
        End Property

        Public ReadOnly Property BookDescription As String Implements IInternalBook.BookDescription
            Get
                Return "Libro Interno de Configuración de Pólizas (Campos)"
            End Get
        End Property

        Public ReadOnly Property Version As String Implements IInternalBook.Version
            Get
                Return "1.0"
            End Get
        End Property

        ''' <summary>
        ''' Returns True directly rather than reading m_FixedTableName, although both hold the same
        ''' value.
        ''' </summary>
        Public ReadOnly Property FixedHeaderTable As Boolean Implements IInternalBook.FixedHeaderTable
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Each call builds a new collection of ten read-only header ("E") fields. They sit in one
        ''' column at X 5, with Y rising by 20 from 5 to 185 and TabIndex rising by 4 from 0 to 36.
        ''' Every field has Length 50, and none sets BaseField or Unique.
        ''' </summary>
        Public Function GetTemplateFieldStruct() As CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
            Dim m_Template_Field_Array As CLS_Template_Field_Collection = Nothing
            Try
                Dim tmp_Template_Field_Array As New CLS_Template_Field_Collection
                Dim m_Field As New CLS_Template_Fields
                ' First field, without a letter, and one of only three fields declared with the
                ' integer type. The others are Configuracion, CR and Activo.
                m_Field.Coord_X = 5
                m_Field.Coord_Y = 5
                m_Field.Description = "Configuracion"
                m_Field.FieldName = "Configuracion"
                m_Field.FieldType = enumCoreSQLDataTypes.dtSQLNumeric_int
                m_Field.isMandatory = True                                          'Obligatoria
                m_Field.Length = 50                                                 'Longitud
                m_Field.Letter = String.Empty                                                'Letra asignada
                m_Field.Read_Only = True                                            ' Solo lectura?
                m_Field.SectionType = "E"c
                m_Field.TabIndex = 0                              'Tipo de sección a la que pertenece E=Encabezado Ó G=Grid
                tmp_Template_Field_Array.Add(m_Field)
                m_Field = New CLS_Template_Fields
                m_Field.Coord_X = 5
                m_Field.Coord_Y = 25
                m_Field.Description = "Campo"
                m_Field.FieldName = "Campo"
                ' From here on, every field except CR and Activo is declared with the date type
                ' dtSQLFecha, which is what consumers of this template will see.
                m_Field.FieldType = enumCoreSQLDataTypes.dtSQLFecha
                m_Field.isMandatory = True                                          'Obligatoria
                m_Field.Length = 50                                                 'Longitud
                ' Letters run E, F, G and H for Campo, CR, Fecha and SeccionTienda. Activo gets J,
                ' and the rest have none.
                m_Field.Letter = "E"                                                'Letra asignada
                m_Field.Read_Only = True                                            ' Solo lectura?
                m_Field.SectionType = "E"c
                m_Field.TabIndex = 4                              'Tipo de sección a la que pertenece E=Encabezado Ó G=Grid
                tmp_Template_Field_Array.Add(m_Field)
                m_Field = New CLS_Template_Fields
                m_Field.Coord_X = 5
                m_Field.Coord_Y = 45
                m_Field.Description = "CR"
                m_Field.FieldName = "CR"
                m_Field.FieldType = enumCoreSQLDataTypes.dtSQLNumeric_int
                m_Field.isMandatory = True                                          'Obligatoria
                m_Field.Length = 50                                                 'Longitud
                ' CR sits at Y 45 and TabIndex 8, the same place and order as CR in the policy
                ' book's template.
                m_Field.Letter = "F"                                                'Letra asignada
                m_Field.Read_Only = True                                            ' Solo lectura?
                m_Field.SectionType = "E"c
                m_Field.TabIndex = 8                              'Tipo de sección a la que pertenece E=Encabezado Ó G=Grid
                tmp_Template_Field_Array.Add(m_Field)
                m_Field = New CLS_Template_Fields
                m_Field.Coord_X = 5
                m_Field.Coord_Y = 65
                m_Field.Description = "Fecha"
                m_Field.FieldName = "Fecha"
                m_Field.FieldType = enumCoreSQLDataTypes.dtSQLFecha
                m_Field.isMandatory = True                                          'Obligatoria
                m_Field.Length = 50                                                 'Longitud
                m_Field.Letter = "G"                                                'Letra asignada
                m_Field.Read_Only = True                                            ' Solo lectura?
                m_Field.SectionType = "E"c
                m_Field.TabIndex = 12                             'Tipo de sección a la que pertenece E=Encabezado Ó G=Grid
                tmp_Template_Field_Array.Add(m_Field)
                m_Field = New CLS_Template_Fields
                m_Field.Coord_X = 5
                m_Field.Coord_Y = 85
                m_Field.Description = "SeccionTienda"
                m_Field.FieldName = "SeccionTienda"
                ' SeccionTienda is the last field with a letter before Activo.
                m_Field.FieldType = enumCoreSQLDataTypes.dtSQLFecha
                m_Field.isMandatory = True                                          'Obligatoria
                m_Field.Length = 50                                                 'Longitud
                m_Field.Letter = "H"                                                'Letra asignada
                m_Field.Read_Only = True                                            ' Solo lectura?
                m_Field.SectionType = "E"c
                m_Field.TabIndex = 16                             'Tipo de sección a la que pertenece E=Encabezado Ó G=Grid
                tmp_Template_Field_Array.Add(m_Field)
                m_Field = New CLS_Template_Fields
                m_Field.Coord_X = 5
                m_Field.Coord_Y = 105
                m_Field.Description = "GrupoUsuarios"
                m_Field.FieldName = "GrupoUsuarios"
                m_Field.FieldType = enumCoreSQLDataTypes.dtSQLFecha
                m_Field.isMandatory = True                                          'Obligatoria
                m_Field.Length = 50                                                 'Longitud
                ' From GrupoUsuarios through TipoConverxion, the four fields have no letter. They
                ' carry only position, order and the shared read-only and mandatory settings.
                m_Field.Letter = String.Empty                                                'Letra asignada
                m_Field.Read_Only = True                                            ' Solo lectura?
                m_Field.SectionType = "E"c
                m_Field.TabIndex = 20                             'Tipo de sección a la que pertenece E=Encabezado Ó G=Grid
                tmp_Template_Field_Array.Add(m_Field)
                m_Field = New CLS_Template_Fields
                m_Field.Coord_X = 5
                m_Field.Coord_Y = 125
                m_Field.Description = "TipoMoneda"
                m_Field.FieldName = "TipoMoneda"
                m_Field.FieldType = enumCoreSQLDataTypes.dtSQLFecha
                m_Field.isMandatory = True                                          'Obligatoria
                m_Field.Length = 50                                                 'Longitud
                m_Field.Letter = String.Empty                                                'Letra asignada
                m_Field.Read_Only = True                                            ' Solo lectura?
                m_Field.SectionType = "E"c
                m_Field.TabIndex = 24                             'Tipo de sección a la que pertenece E=Encabezado Ó G=Grid
                tmp_Template_Field_Array.Add(m_Field)
                m_Field = New CLS_Template_Fields
                m_Field.Coord_X = 5
                m_Field.Coord_Y = 145
                m_Field.Description = "GrupoConsolidacion"
                m_Field.FieldName = "GrupoConsolidacion"
                m_Field.FieldType = enumCoreSQLDataTypes.dtSQLFecha
                m_Field.isMandatory = True                                          'Obligatoria
                m_Field.Length = 50                                                 'Longitud
                m_Field.Letter = String.Empty                                                'Letra asignada
                m_Field.Read_Only = True                                            ' Solo lectura?
                m_Field.SectionType = "E"c
                m_Field.TabIndex = 28                             'Tipo de sección a la que pertenece E=Encabezado Ó G=Grid
                tmp_Template_Field_Array.Add(m_Field)
                m_Field = New CLS_Template_Fields
                m_Field.Coord_X = 5
                m_Field.Coord_Y = 165
                m_Field.Description = "TipoConverxion"
                ' Name and description both use the spelling TipoConverxion; anything matching
                ' fields by name has to use that exact text.
                m_Field.FieldName = "TipoConverxion"
                m_Field.FieldType = enumCoreSQLDataTypes.dtSQLFecha
                m_Field.isMandatory = True                                          'Obligatoria
                m_Field.Length = 50                                                 'Longitud
                m_Field.Letter = String.Empty                                                'Letra asignada
                m_Field.Read_Only = True                                            ' Solo lectura?
                m_Field.SectionType = "E"c
                m_Field.TabIndex = 32                             'Tipo de sección a la que pertenece E=Encabezado Ó G=Grid
                tmp_Template_Field_Array.Add(m_Field)
                m_Field = New CLS_Template_Fields
                m_Field.Coord_X = 5
                m_Field.Coord_Y = 185
                m_Field.Description = "Activo"
                m_Field.FieldName = "Activo"
                m_Field.FieldType = enumCoreSQLDataTypes.dtSQLNumeric_int
                ' Activo is the only field in this template that is not mandatory, and the last
                ' one, at Y 185.
                m_Field.isMandatory = False                                          'Obligatoria
                m_Field.Length = 50                                                 'Longitud
                m_Field.Letter = "J"                                                'Letra asignada
                m_Field.Read_Only = True                                            ' Solo lectura?
                m_Field.SectionType = "E"c
                m_Field.TabIndex = 36                             'Tipo de sección a la que pertenece E=Encabezado Ó G=Grid
                tmp_Template_Field_Array.Add(m_Field)
                Return tmp_Template_Field_Array
            Catch ex As Exception
                Console.WriteLine("No se pudo crear la estructura para el libro. " & ex.Message)
                ' The exception is rethrown after logging, so a caller receives either the full
                ' collection or an exception.
                Throw ex
            End Try
            Return m_Template_Field_Array
        End Function
    End Class
End Namespace
