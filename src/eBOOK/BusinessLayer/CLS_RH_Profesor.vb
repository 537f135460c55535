' Defines the RH_Profesor_Sist book as a CLS_InternalBook subclass that returns its book name in
' three ways. Each call to GetTemplateFieldStruct builds a fresh, ordered collection of 26 field
' descriptors. Each descriptor gets a screen position, label, field name, type code, length,
' mandatory flag, tab order and section type in one statement, and is then added to the
' collection. The descriptors form three columns at X 5, 300 and 600, stepping 20 down each
' column, and TabIndex rises by 4 from field to field across the whole list. No state is kept
' between calls, because the class holds only fixed values.
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Format
Imports LORVAVEX.MINETRA.SystemFramework
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.InternalBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer

Namespace eBook.BusinessLayer
    ''' <summary>
    ''' Declares no instance fields of its own, so every member shown here returns fixed values and
    ''' needs no setup before it is called.
    ''' </summary>
    Public Class CLS_RH_Profesor
        Inherits CLS_InternalBook


#Region " PRIVATES "
        ''' <summary>
        ''' Book identifier. getBookName and BookName each return their own copy of this text
        ''' instead of reading this constant, so renaming the book means changing all three.
        ''' </summary>
        Public Const m_BookName As String = "RH_Profesor_Sist"
#End Region

        ''' <summary>
        ''' Shared form of the book name, callable without an instance. It returns its value by
        ''' assigning to the function name.
        ''' </summary>
        Shared Function getBookName() As String


            getBookName = "RH_Profesor_Sist"
        End Function

        ''' <summary>
        ''' Instance form of the same name, for code that holds a CLS_RH_Profesor object rather than
        ''' the type.
        ''' </summary>
        ReadOnly Property BookName() As String
            Get
                BookName = "RH_Profesor_Sist"
            End Get
        End Property
        ''' <summary>
        ''' Builds a new collection on every call, so a caller can change the result without
        ''' affecting later calls. The order of the Add calls is the order of the collection, and it
        ''' also runs in ascending TabIndex.
        ''' </summary>
        Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection

            Try
                ' Preset to Nothing. The normal path overwrites it with the built collection, and
                ' any exception is rethrown, so a caller never receives Nothing from this
                ' function.
                GetTemplateFieldStruct = Nothing
                Dim RetCollection As New CLS_Template_Field_Collection
                ' One variable is reused for every entry. Each New makes a separate object before
                ' it is filled and added, so entries already in the collection are not changed.
                Dim RetField As CLS_Template_Fields

                RetField = New CLS_Template_Fields
                ' First column, first row (X 5, Y 5, TabIndex 0). This is the only mandatory field
                ' of the 26. Every field also gets an empty Letter, Read_Only False and
                ' SectionType E.
                RetField.Coord_X = 5 : RetField.Coord_Y = 5 : RetField.Description = "Nombre Profesor" : RetField.FieldName = "Nombre_Prof" : RetField.FieldType = "Sc" : RetField.isMandatory = True : RetField.Length = 50 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 0
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                ' Each further row in a column adds 20 to Y and 4 to TabIndex. Row 2 is Y 25 with
                ' TabIndex 4, and row 10 is Y 5 + 9 x 20 = 185 with TabIndex 36.
                RetField.Coord_X = 5 : RetField.Coord_Y = 25 : RetField.Description = "Grado Académico" : RetField.FieldName = "Grado_Acad" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 250 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 4
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                RetField.Coord_X = 5 : RetField.Coord_Y = 45 : RetField.Description = "PeHC" : RetField.FieldName = "PeHC" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 50 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 8
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                RetField.Coord_X = 5 : RetField.Coord_Y = 65 : RetField.Description = "PePD" : RetField.FieldName = "PePD" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 50 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 12
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                RetField.Coord_X = 5 : RetField.Coord_Y = 85 : RetField.Description = "AsigProf" : RetField.FieldName = "AsigProf" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 250 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 16
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                RetField.Coord_X = 5 : RetField.Coord_Y = 105 : RetField.Description = "Asignaturas coord." : RetField.FieldName = "AsigCoord" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 250 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 20
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                RetField.Coord_X = 5 : RetField.Coord_Y = 125 : RetField.Description = "Semestre" : RetField.FieldName = "Semestre" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 250 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 24
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                RetField.Coord_X = 5 : RetField.Coord_Y = 145 : RetField.Description = "Docente" : RetField.FieldName = "Docente" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 250 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 28
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                RetField.Coord_X = 5 : RetField.Coord_Y = 165 : RetField.Description = "Focus Group" : RetField.FieldName = "FocusGroup" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 250 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 32
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                ' Last row of the first column at Y 185, and the only field in this book with type
                ' code Dt.
                RetField.Coord_X = 5 : RetField.Coord_Y = 185 : RetField.Description = "Primer ingreso" : RetField.FieldName = "Primer_Ingreso" : RetField.FieldType = "Dt" : RetField.isMandatory = False : RetField.Length = 50 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 36
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                ' The second column starts at X 300 with Y reset to 5, while TabIndex continues
                ' from 36 to 40. Tab order therefore runs down the whole first column before
                ' entering the second.
                RetField.Coord_X = 300 : RetField.Coord_Y = 5 : RetField.Description = "Contrato" : RetField.FieldName = "Contrato" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 50 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 40
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                RetField.Coord_X = 300 : RetField.Coord_Y = 25 : RetField.Description = "Escalafon docente" : RetField.FieldName = "Escalafon" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 250 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 44
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                RetField.Coord_X = 300 : RetField.Coord_Y = 45 : RetField.Description = "Tipo de dedicacion" : RetField.FieldName = "Tipo_Dedicac" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 250 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 48
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                RetField.Coord_X = 300 : RetField.Coord_Y = 65 : RetField.Description = "Nro horas contratadas" : RetField.FieldName = "NoHorasContr" : RetField.FieldType = "Sc" : RetField.isMandatory = False : RetField.Length = 250 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 52
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                RetField.Coord_X = 300 : RetField.Coord_Y = 85 : RetField.Description = "Programa" : RetField.FieldName = "Programa" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 250 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 56
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                RetField.Coord_X = 300 : RetField.Coord_Y = 105 : RetField.Description = "Facultad" : RetField.FieldName = "Facultad" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 250 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 60
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                RetField.Coord_X = 300 : RetField.Coord_Y = 125 : RetField.Description = "Modalidad" : RetField.FieldName = "Modalidad" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 50 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 64
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                RetField.Coord_X = 300 : RetField.Coord_Y = 145 : RetField.Description = "Cargo" : RetField.FieldName = "Cargo" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 250 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 68
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                RetField.Coord_X = 300 : RetField.Coord_Y = 165 : RetField.Description = "Dedicacion" : RetField.FieldName = "Dedicacion" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 50 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 72
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                ' Tenth and last row of the second column: Y 185, TabIndex 76.
                RetField.Coord_X = 300 : RetField.Coord_Y = 185 : RetField.Description = "Tpo_Compl_Eq_Asociado" : RetField.FieldName = "Tpo_Compl_Eq_Asociado" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 250 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 76
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                ' The third column starts at X 600, again from Y 5, and TabIndex continues at 80.
                ' It holds six fields and ends at Y 105.
                RetField.Coord_X = 600 : RetField.Coord_Y = 5 : RetField.Description = "Dif_Salarios" : RetField.FieldName = "Dif_Salarios" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 250 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 80
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                RetField.Coord_X = 600 : RetField.Coord_Y = 25 : RetField.Description = "Estado" : RetField.FieldName = "Estado" : RetField.FieldType = "Sc" : RetField.isMandatory = False : RetField.Length = 50 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 84
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                RetField.Coord_X = 600 : RetField.Coord_Y = 45 : RetField.Description = "Estado del registro" : RetField.FieldName = "Estado_Reg" : RetField.FieldType = "Sc" : RetField.isMandatory = False : RetField.Length = 50 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 88
                RetCollection.Add(RetField)

                RetField = New CLS_Template_Fields
                ' Lengths in this list are either 50 or 250, and this observation field takes 250.
                ' Y keeps the 20-step pattern here (65, then 85, then 105).
                RetField.Coord_X = 600 : RetField.Coord_Y = 65 : RetField.Description = "Obs Proceso Selección" : RetField.FieldName = "Obs_Proc_Selec" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 250 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 92
                RetCollection.Add(RetField)
                RetField = New CLS_Template_Fields
                RetField.Coord_X = 600 : RetField.Coord_Y = 85 : RetField.Description = "Fecha Desvinculación" : RetField.FieldName = "Fecha_Desvinculacion" : RetField.FieldType = "Sc" : RetField.isMandatory = False : RetField.Length = 50 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 96
                RetCollection.Add(RetField)

                RetField = New CLS_Template_Fields
                ' Final entry: the 26th field, with TabIndex 4 x 25 = 100, at X 600, Y 105.
                RetField.Coord_X = 600 : RetField.Coord_Y = 105 : RetField.Description = "Obs Desvinculación" : RetField.FieldName = "Obs_Desv" : RetField.FieldType = "Cc" : RetField.isMandatory = False : RetField.Length = 250 : RetField.Letter = String.Empty : RetField.Read_Only = False : RetField.SectionType = "E" : RetField.TabIndex = 100
                RetCollection.Add(RetField)

                ' Assigned only after every Add has succeeded, so a partly built collection is
                ' never returned.
                GetTemplateFieldStruct = RetCollection
            Catch ex As Exception
                ' Writes the method name and the message to the console, then rethrows so the
                ' caller still sees the failure.
                Console.WriteLine("CLS_RH_Profesor.getTemplateFieldStruct() " & ex.Message)
                Throw ex
            End Try
        End Function

      
    End Class
End Namespace
