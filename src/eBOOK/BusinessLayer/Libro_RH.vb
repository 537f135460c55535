' Defines seven book classes that derive from CLS_InternalBook, each tying a fixed book name to a
' shared builder of template field definitions. Each class exposes its name three ways: a
' constant, a shared function and an instance property, all returning the same text.
' GetTemplateFieldStruct creates a new CLS_Template_Field_Collection on each call and fills it
' with CLS_Template_Fields objects in a fixed order. On any error it writes the message to the
' console and rethrows. The classes share no state with each other and need no particular call
' order.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataAccessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer


Namespace eBook.BusinessLayer

    ''' <summary>
    ''' Book whose template has five fields. Director and Nombre are mandatory; Observaciones,
    ''' Documento and NivelEst are optional.
    ''' </summary>
    Public Class CLS_RH_Materia
        Inherits CLS_InternalBook

        ''' <summary>
        ''' Because this is a Const, callers in other assemblies embed the value when they compile,
        ''' so changing it means rebuilding them as well. getBookName and BookName both return
        ''' exactly this text.
        ''' </summary>
        Public Const m_BookName As String = "RH_Materia_Sist"

        ''' <summary>
        ''' Shared, so the name can be read without creating an instance of the book.
        ''' </summary>
        Public Shared Function getBookName() As String
            Return m_BookName
        End Function

        ''' <summary>
        ''' Instance view of the same constant; it always returns the same text as getBookName.
        ''' </summary>
        Public ReadOnly Property BookName() As String
            Get
                Return m_BookName
            End Get
        End Property


        ''' <summary>
        ''' Builds a new collection on every call, so a caller can change the result without
        ''' affecting later calls. Fields are added in screen order: Coord_Y runs 5, 25, 45, 65, 85
        ''' (steps of 20) and TabIndex runs 0, 4, 8, 12, 16 (steps of 4), all at Coord_X 5. An
        ''' inserted field has to keep both sequences consistent.
        ''' </summary>
        Public Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection

            ' The function either returns the filled collection from inside the Try or throws, so
            ' callers never receive this initial Nothing.
            Dim oTFC As CLS_Template_Field_Collection = Nothing

            Try

                oTFC = New CLS_Template_Field_Collection

                ' The name is bracketed because Of is a reserved word in Visual Basic. Each later
                ' block first assigns a New instance to it, so filling one field never changes an
                ' object that was already added.
                Dim [of] As New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 5
                    .Description = "Director de Departamento Docente ó CTA"
                    .FieldName = "Director"
                    ' FieldType and SectionType are plain values read elsewhere. This file uses
                    ' the types "Cadena", "Texto" and "Radio", and gives every field SectionType
                    ' 'E'.
                    .FieldType = "Cadena"
                    .isMandatory = True
                    .Length = 50
                    ' Letter stays empty for ordinary fields; only the two Radio fields of
                    ' CLS_RH_PREG_ECOA set it.
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 0
                End With
                oTFC.Add([of])

                [of] = New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 25
                    .Description = "Empleado"
                    .FieldName = "Nombre"
                    .FieldType = "Cadena"
                    .isMandatory = True
                    .Length = 50
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 4
                End With
                oTFC.Add([of])

                [of] = New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 45
                    .Description = "Observaciones"
                    .FieldName = "Observaciones"
                    ' "Texto" fields are given Length 250 here, against 50 for the "Cadena" fields
                    ' above.
                    .FieldType = "Texto"
                    .isMandatory = False
                    .Length = 250
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 8
                End With
                oTFC.Add([of])

                [of] = New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 65
                    .Description = "Documento"
                    .FieldName = "Documento"
                    .FieldType = "Texto"
                    .isMandatory = False
                    .Length = 250
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 12
                End With
                oTFC.Add([of])

                [of] = New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 85
                    ' The description differs from FieldName "NivelEst"; the FieldName is the
                    ' value stored in the definition.
                    .Description = "Nivelación de Estudios"
                    .FieldName = "NivelEst"
                    .FieldType = "Cadena"
                    .isMandatory = False
                    .Length = 50
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 16
                End With
                oTFC.Add([of])

                ' Reached only after all five Add calls succeed, so a returned collection always
                ' holds the complete template.
                Return oTFC

            Catch ex As Exception
                ' The exception is logged and then propagated, so the caller still sees the
                ' failure and gets no partial collection.
                Console.WriteLine("Error al obtener la estructura la plantilla: " & ex.Message)
                Throw ex
            End Try

        End Function

    End Class


    ''' <summary>
    ''' Book with four fields; only Nombre is mandatory. It resembles CLS_RH_Materia without the
    ''' Director field and ends with a study-level field.
    ''' </summary>
    Public Class CLS_RH_Nivel_Est
        Inherits CLS_InternalBook

        Public Const m_BookName As String = "RH_Nivel_Est_Sist"

        Public Shared Function getBookName() As String
            Return m_BookName
        End Function

        Public ReadOnly Property BookName() As String
            Get
                Return m_BookName
            End Get
        End Property

        ''' <summary>
        ''' Same construction as the other builders, with four fields: Coord_Y runs 5, 25, 45, 65
        ''' and TabIndex runs 0, 4, 8, 12.
        ''' </summary>
        Public Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection

            Dim oTFC As CLS_Template_Field_Collection = Nothing

            Try

                oTFC = New CLS_Template_Field_Collection

                Dim [of] As New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 5
                    .Description = "Empleado"
                    .FieldName = "Nombre"
                    .FieldType = "Cadena"
                    .isMandatory = True
                    .Length = 50
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 0
                End With
                oTFC.Add([of])

                [of] = New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 25
                    .Description = "Observaciones"
                    .FieldName = "Observaciones"
                    .FieldType = "Texto"
                    .isMandatory = False
                    .Length = 250
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 4
                End With
                oTFC.Add([of])

                [of] = New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 45
                    .Description = "Documento"
                    .FieldName = "Documento"
                    .FieldType = "Texto"
                    .isMandatory = False
                    .Length = 250
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 8
                End With
                oTFC.Add([of])

                [of] = New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 65
                    ' Unlike CLS_RH_Materia's NivelEst, this field is named "NivelEstudios" and
                    ' typed "Texto", yet its Length is 50, not the 250 used by the other Texto
                    ' fields here.
                    .Description = "NivelEstudios"
                    .FieldName = "NivelEstudios"
                    .FieldType = "Texto"
                    .isMandatory = False
                    .Length = 50
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 12
                End With
                oTFC.Add([of])

                ' Returned only after all four fields have been added.
                Return oTFC

            Catch ex As Exception
                Console.WriteLine("Error al obtener la estructura la plantilla: " & ex.Message)
                Throw ex
            End Try

        End Function

    End Class


    ''' <summary>
    ''' Book whose four fields are all mandatory: Profesor, ModalidadAcademico, Nombre and the
    ''' impartition field.
    ''' </summary>
    Public Class CLS_RH_POSIBILIDAD_IMPARTIR
        Inherits CLS_InternalBook

        Public Const m_BookName As String = "RH_PosImp_Sist"

        Public Shared Function getBookName() As String
            Return m_BookName
        End Function

        Public ReadOnly Property BookName() As String
            Get
                Return m_BookName
            End Get
        End Property

        ''' <summary>
        ''' Positions follow the usual pattern: Coord_Y 5, 25, 45, 65 and TabIndex 0, 4, 8, 12, all
        ''' at Coord_X 5.
        ''' </summary>
        Public Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection

            Dim oTFC As CLS_Template_Field_Collection = Nothing

            Try

                oTFC = New CLS_Template_Field_Collection

                Dim [of] As New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 5
                    .Description = "Nombre del Profesor"
                    .FieldName = "Profesor"
                    .FieldType = "Cadena"
                    .isMandatory = True
                    .Length = 50
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 0
                End With
                oTFC.Add([of])

                [of] = New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 25
                    .Description = "Modalidad Académica"
                    .FieldName = "ModalidadAcademico"
                    .FieldType = "Cadena"
                    .isMandatory = True
                    .Length = 50
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 4
                End With
                oTFC.Add([of])

                [of] = New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 45
                    .Description = "Empleado"
                    .FieldName = "Nombre"
                    .FieldType = "Cadena"
                    .isMandatory = True
                    .Length = 50
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 8
                End With
                oTFC.Add([of])

                [of] = New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 65
                    .Description = "Posibilidad de Impartición"
                    ' This FieldName contains spaces and is stored as written, so any lookup by
                    ' field name must use exactly this text, spaces included.
                    .FieldName = "Posibilidad de Impartir"
                    .FieldType = "Texto"
                    .isMandatory = True
                    ' A "Texto" field with Length 50, shorter than the 250 used by Observaciones
                    ' and Documento.
                    .Length = 50
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 12
                End With
                oTFC.Add([of])

                Return oTFC

            Catch ex As Exception
                Console.WriteLine("Error al obtener la estructura la plantilla: " & ex.Message)
                Throw ex
            End Try

        End Function

    End Class


    ''' <summary>
    ''' Book with five fields: employee number, name and a mandatory summary, then two optional
    ''' Radio fields.
    ''' </summary>
    Public Class CLS_RH_PREG_ECOA
        Inherits CLS_InternalBook

        Public Const m_BookName As String = "RH_PregECOA_Sist"

        Public Shared Function getBookName() As String
            Return m_BookName
        End Function

        Public ReadOnly Property BookName() As String
            Get
                Return m_BookName
            End Get
        End Property

        ''' <summary>
        ''' The first three fields follow the 20-step Coord_Y pattern (5, 25, 45). The two Radio
        ''' fields both sit at Coord_Y 65 and are told apart only by Letter and TabIndex.
        ''' </summary>
        Public Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection

            Dim oTFC As CLS_Template_Field_Collection = Nothing

            Try

                oTFC = New CLS_Template_Field_Collection

                Dim [of] As New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 5
                    .Description = "Numero de Empleado"
                    ' This FieldName contains a period and a space; name lookups must match it
                    ' exactly.
                    .FieldName = "No. Emp"
                    .FieldType = "Cadena"
                    .isMandatory = True
                    .Length = 50
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 0
                End With
                oTFC.Add([of])

                [of] = New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 25
                    .Description = "Nombre"
                    .FieldName = "Nombre"
                    .FieldType = "Cadena"
                    .isMandatory = True
                    .Length = 50
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 4
                End With
                oTFC.Add([of])

                [of] = New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 45
                    .Description = "Resumen de Datos"
                    .FieldName = "Resumen"
                    .FieldType = "Texto"
                    .isMandatory = True
                    ' Summary text gets Length 250, like the other Texto fields of that size in
                    ' this file.
                    .Length = 250
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 8
                End With
                oTFC.Add([of])

                ' First Radio option, at Coord_X 5, Coord_Y 65 with TabIndex 12.
                [of] = New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 65
                    .Description = "Pregunta ECOA"
                    .FieldName = "ECOA"
                    .FieldType = "Radio"
                    .isMandatory = False
                    .Length = 50
                    ' Letter "S" identifies this option; the NECOA field below uses "N" at the
                    ' same coordinates.
                    .Letter = "S"
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 12
                End With
                oTFC.Add([of])

                ' Second Radio option. It shares Coord_X 5 and Coord_Y 65 with the ECOA field, so
                ' the two occupy the same position and differ in Letter ("N") and TabIndex (16).
                [of] = New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 65
                    .Description = "Pregunta NECOA"
                    .FieldName = "NECOA"
                    .FieldType = "Radio"
                    .isMandatory = False
                    .Length = 50
                    .Letter = "N"
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 16
                End With
                oTFC.Add([of])

                ' Returned after all five fields are added, with the two Radio fields last.
                Return oTFC

            Catch ex As Exception
                Console.WriteLine("Error al obtener la estructura la plantilla: " & ex.Message)
                Throw ex
            End Try

        End Function

    End Class


    ''' <summary>
    ''' Book with two mandatory "Cadena" fields: Profesor and CP.
    ''' </summary>
    Public Class CLS_RH_PROF_DOMICILIO
        Inherits CLS_InternalBook

        Public Const m_BookName As String = "RH_ProfDom_Sist"

        Public Shared Function getBookName() As String
            Return m_BookName
        End Function

        Public ReadOnly Property BookName() As String
            Get
                Return m_BookName
            End Get
        End Property

        ''' <summary>
        ''' Builds the shortest template in this file: Coord_Y 5 and 25, TabIndex 0 and 4.
        ''' </summary>
        Public Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection

            Dim oTFC As CLS_Template_Field_Collection = Nothing

            Try

                oTFC = New CLS_Template_Field_Collection

                Dim [of] As New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 5
                    .Description = "Nombre del Profesor"
                    .FieldName = "Profesor"
                    .FieldType = "Cadena"
                    .isMandatory = True
                    .Length = 50
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 0
                End With
                oTFC.Add([of])

                [of] = New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 25
                    ' The postal code is stored as a 50-character "Cadena", not as a distinct
                    ' numeric type.
                    .Description = "Codigo Postal"
                    .FieldName = "CP"
                    .FieldType = "Cadena"
                    .isMandatory = True
                    .Length = 50
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 4
                End With
                oTFC.Add([of])

                ' Returned after both fields are added.
                Return oTFC

            Catch ex As Exception
                Console.WriteLine("Error al obtener la estructura la plantilla: " & ex.Message)
                Throw ex
            End Try

        End Function

    End Class


    ''' <summary>
    ''' Book with three mandatory fields: Profesor, Email and Observaciones.
    ''' </summary>
    Public Class CLS_RH_PROF_EMAIL
        Inherits CLS_InternalBook

        Public Const m_BookName As String = "RH_Prof_Email_Sist"

        Public Shared Function getBookName() As String
            Return m_BookName
        End Function

        Public ReadOnly Property BookName() As String
            Get
                Return m_BookName
            End Get
        End Property

        ''' <summary>
        ''' Coord_Y runs 5, 25, 45 and TabIndex runs 0, 4, 8.
        ''' </summary>
        Public Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection

            Dim oTFC As CLS_Template_Field_Collection = Nothing

            Try

                oTFC = New CLS_Template_Field_Collection

                Dim [of] As New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 5
                    .Description = "Nombre del Profesor"
                    .FieldName = "Profesor"
                    .FieldType = "Cadena"
                    .isMandatory = True
                    .Length = 50
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 0
                End With
                oTFC.Add([of])

                [of] = New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 25
                    .Description = "E-mail"
                    .FieldName = "Email"
                    .FieldType = "Cadena"
                    .isMandatory = True
                    .Length = 50
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 4
                End With
                oTFC.Add([of])

                [of] = New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 45
                    .Description = "Observaciones"
                    .FieldName = "Observaciones"
                    .FieldType = "Texto"
                    ' Here Observaciones is mandatory, whereas CLS_RH_Materia and CLS_RH_Nivel_Est
                    ' mark their Observaciones field optional; each class sets this flag
                    ' independently.
                    .isMandatory = True
                    .Length = 250
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 8
                End With
                oTFC.Add([of])

                ' Returned after all three fields are added.
                Return oTFC

            Catch ex As Exception
                Console.WriteLine("Error al obtener la estructura la plantilla: " & ex.Message)
                Throw ex
            End Try

        End Function

    End Class


    ''' <summary>
    ''' Book with the longest template in this file: six fields. Profesor, Observaciones and
    ''' NumPublica are mandatory; DocPDF, NombreRevista and LibroAutor are optional.
    ''' </summary>
    Public Class CLS_RH_PUBLICACIONES
        Inherits CLS_InternalBook

        Public Const m_BookName As String = "RH_Publica_Sist"

        Public Shared Function getBookName() As String
            Return m_BookName
        End Function

        Public ReadOnly Property BookName() As String
            Get
                Return m_BookName
            End Get
        End Property

        ''' <summary>
        ''' The six fields extend the usual pattern: Coord_Y 5, 25, 45, 65, 85, 105 and TabIndex 0,
        ''' 4, 8, 12, 16, 20.
        ''' </summary>
        Public Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection

            Dim oTFC As CLS_Template_Field_Collection = Nothing

            Try

                oTFC = New CLS_Template_Field_Collection

                Dim [of] As New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 5
                    .Description = "Nombre del Profesor"
                    .FieldName = "Profesor"
                    .FieldType = "Cadena"
                    .isMandatory = True
                    .Length = 50
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 0
                End With
                oTFC.Add([of])

                [of] = New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 25
                    .Description = "Observaciones"
                    .FieldName = "Observaciones"
                    .FieldType = "Texto"
                    .isMandatory = True
                    .Length = 250
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 4
                End With
                oTFC.Add([of])

                [of] = New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 45
                    .Description = "Documento Adjunto"
                    .FieldName = "DocPDF"
                    ' An attached-document field typed "Texto" with Length 250, matching Documento
                    ' in the other templates.
                    .FieldType = "Texto"
                    .isMandatory = False
                    .Length = 250
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 8
                End With
                oTFC.Add([of])

                [of] = New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 65
                    .Description = "No. Publicaciones"
                    .FieldName = "NumPublica"
                    ' Although its description is a count, this field is typed "Cadena" with
                    ' Length 50, like the name fields.
                    .FieldType = "Cadena"
                    .isMandatory = True
                    .Length = 50
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 12
                End With
                oTFC.Add([of])

                [of] = New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 85
                    .Description = "NombreRevista"
                    .FieldName = "NombreRevista"
                    ' Both trailing "Texto" fields (NombreRevista and LibroAutor) use Length 50,
                    ' and their Description repeats the FieldName.
                    .FieldType = "Texto"
                    .isMandatory = False
                    .Length = 50
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 16
                End With
                oTFC.Add([of])

                [of] = New CLS_Template_Fields
                With [of]
                    .Coord_X = 5
                    .Coord_Y = 105
                    .Description = "LibroAutor"
                    .FieldName = "LibroAutor"
                    .FieldType = "Texto"
                    .isMandatory = False
                    .Length = 50
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"c
                    .TabIndex = 20
                End With
                oTFC.Add([of])

                ' Returned only after all six fields have been added.
                Return oTFC

            Catch ex As Exception
                ' Same handling as the other builders: the error is logged to the console and
                ' rethrown to the caller.
                Console.WriteLine("Error al obtener la estructura la plantilla: " & ex.Message)
                Throw ex
            End Try

        End Function

    End Class

End Namespace
