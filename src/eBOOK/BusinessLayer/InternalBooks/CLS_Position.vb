' Describes the positions book: fixed name, description, version and header flag through
' IInternalBook, and a template of four read-only header fields. There is no data access; each
' value is built in the members declared below.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK

Namespace eBook.BusinessLayer.InternalBooks
    Public Class CLS_Position
        Inherits CLS_InternalBook
        Implements IInternalBook

        Public Const m_FixedTableName As Boolean = True

        ''' <summary>
        ''' BookName and BookDescription return the same text.
        ''' </summary>
        Public ReadOnly Property BookName As String Implements IInternalBook.BookName
            Get
                Return "Libro Interno de Posiciones"
            End Get
        End Property

        Public ReadOnly Property BookDescription As String Implements IInternalBook.BookDescription
            Get
                Return "Libro Interno de Posiciones"
            End Get
        End Property

        Public ReadOnly Property Version As String Implements IInternalBook.Version
            Get
                Return "1.0"
            End Get
        End Property

        ''' <summary>
        ''' Returns True directly; it does not read the m_FixedTableName constant, though both hold
        ''' True.
        ''' </summary>
        Public ReadOnly Property FixedHeaderTable As Boolean Implements IInternalBook.FixedHeaderTable
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Each call returns a new collection of four header ("E") fields in one column at X 5. Y
        ''' rises by 20 from 5 to 65 and TabIndex by 4 from 0 to 12. All are mandatory, read-only,
        ''' length 50 and without a letter.
        ''' </summary>
        Public Function GetTemplateFieldStruct() As CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
            Dim m_Template_Field_Array As CLS_Template_Field_Collection = Nothing
            Try
                Dim tmp_Template_Field_Array As New CLS_Template_Field_Collection
                Dim m_Field As New CLS_Template_Fields
                m_Field.Coord_X = 5
                m_Field.Coord_Y = 5
                m_Field.Description = "CONTEXTO"
                m_Field.FieldName = "CONTEXTO"
                ' CONTEXTO is the only text field. The three that follow are declared with the
                ' date type dtSQLFecha.
                m_Field.FieldType = enumCoreSQLDataTypes.dtString
                m_Field.isMandatory = True                                          'Obligatoria
                m_Field.Length = 50                                                 'Longitud
                m_Field.Letter = String.Empty                                                'Letra asignada
                m_Field.Read_Only = True                                            ' Solo lectura?
                m_Field.SectionType = "E"c
                m_Field.TabIndex = 0                        'Tipo de sección a la que pertenece E=Encabezado  ; G=Grid

                tmp_Template_Field_Array.Add(m_Field)
                m_Field = New CLS_Template_Fields
                m_Field.Coord_X = 5
                m_Field.Coord_Y = 25
                m_Field.Description = "POSICION"
                m_Field.FieldName = "POSICION"
                ' POSICION uses the date type, the same as FECHAEFECTO below.
                m_Field.FieldType = enumCoreSQLDataTypes.dtSQLFecha
                m_Field.isMandatory = True                                          'Obligatoria
                m_Field.Length = 50                                                 'Longitud
                m_Field.Letter = String.Empty                                                'Letra asignada
                m_Field.Read_Only = True                                            ' Solo lectura?
                m_Field.SectionType = "E"c
                m_Field.TabIndex = 4                        'Tipo de sección a la que pertenece E=Encabezado  ; G=Grid

                tmp_Template_Field_Array.Add(m_Field)
                m_Field = New CLS_Template_Fields
                m_Field.Coord_X = 5
                m_Field.Coord_Y = 45
                m_Field.Description = "FECHAEFECTO"
                m_Field.FieldName = "FECHAEFECTO"
                m_Field.FieldType = enumCoreSQLDataTypes.dtSQLFecha
                m_Field.isMandatory = True                                          'Obligatoria
                m_Field.Length = 50                                                 'Longitud
                m_Field.Letter = String.Empty                                                'Letra asignada
                m_Field.Read_Only = True                                            ' Solo lectura?
                m_Field.SectionType = "E"c
                m_Field.TabIndex = 8                        'Tipo de sección a la que pertenece E=Encabezado  ; G=Grid
                tmp_Template_Field_Array.Add(m_Field)
                m_Field = New CLS_Template_Fields
                m_Field.Coord_X = 5
                m_Field.Coord_Y = 65
                m_Field.Description = "FOLIO"
                m_Field.FieldName = "FOLIO"
                ' FOLIO is also declared as dtSQLFecha, so consumers of this template treat it as
                ' a date field.
                m_Field.FieldType = enumCoreSQLDataTypes.dtSQLFecha
                m_Field.isMandatory = True                                          'Obligatoria
                m_Field.Length = 50                                                 'Longitud
                m_Field.Letter = String.Empty                                                'Letra asignada
                m_Field.Read_Only = True                                            ' Solo lectura?
                m_Field.SectionType = "E"c
                m_Field.TabIndex = 12                        'Tipo de sección a la que pertenece E=Encabezado  ; G=Grid
                tmp_Template_Field_Array.Add(m_Field)

                Return tmp_Template_Field_Array
            Catch ex As Exception
                Console.WriteLine("No se pudo crear la estructura para el libro. " & ex.Message)
                ' The exception is rethrown after logging, so a caller gets either all four fields
                ' or an exception.
                Throw ex
            End Try
            Return m_Template_Field_Array
        End Function

    End Class
End Namespace
