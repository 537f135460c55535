' Manages accounting-policy book configurations: one data layer holds configuration headers and a
' second holds the fields linked to each configuration, and the ConnectionString property points
' both at the same database. Reads are passed straight to those two layers. Save runs
' ConfigurationIsValid, which uses the first-match lookups for group, charge, credit and
' capture-id fields, then writes the header and replaces the field rows. Delete negates a
' configuration's Id and updates the row. The folio method combines year, month and a per-series
' counter kept through CLS_MatriculaBAL, and the template method describes seven read-only header
' fields.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Namespace eBook.BusinessLayer.InternalBooks
    Public Class CLS_PolicyBAL
        Inherits CLS_InternalBook
        Implements IInternalBook

        ''' <summary>
        ''' Header-row data layer, also used for the help table and group help documents. The
        ''' attribute only hides the field from debugger variable windows.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private m_DAL As CLS_PolicyDAL = New CLS_PolicyDAL()
        ''' <summary>
        ''' Field-row data layer; Save clears a configuration's rows and reinserts them through this
        ''' object.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private m_FieldLayer As CLS_PolicyFieldConfigDAL = New CLS_PolicyFieldConfigDAL()

        Public Const m_FixedTableName As Boolean = True

        ''' <summary>
        ''' The setter gives both data layers the same string, so a configuration and its fields are
        ''' read from one database. The getter reads only the header layer, which matches the field
        ''' layer because both are private and set together here.
        ''' </summary>
        Public Property ConnectionString As String
            Get
                Return m_DAL.ConnectionString
            End Get
            Set(value As String)
                m_DAL.ConnectionString = value
                m_FieldLayer.ConnectionString = value
            End Set
        End Property

        Public Function GetAllConfigurations() As List(Of CLS_PolicyConfigInfo)
            Return m_DAL.GetAllConfigurations
        End Function

        ''' <summary>
        ''' Looks up by numeric id. The overload below looks up by code text. What comes back when
        ''' nothing matches is up to the data layer.
        ''' </summary>
        Public Function GetPolicyInfo(ConfigId As Integer) As CLS_PolicyConfigInfo
            Return m_DAL.GetPolicyInfo(ConfigId)
        End Function
        Public Function GetPolicyInfo(Code As String) As CLS_PolicyConfigInfo
            Return m_DAL.GetPolicyInfo(Code)
        End Function

        ''' <summary>
        ''' Returns the field rows linked to one configuration, as loaded by the field data layer.
        ''' </summary>
        Public Function GetFieldsConfiguration(ConfigurationId As String) As List(Of CLS_PolicyFieldConfigInfo)
            Return m_FieldLayer.GetFieldsConfiguration(ConfigurationId)
        End Function

        ''' <summary>
        ''' The checks run in order and the first failure throws with its own message, so this
        ''' method never returns False. A normal return means the configuration is valid. For
        ''' example, a list with charge and credit fields but no group field fails at the group
        ''' check, before charge and credit are examined.
        ''' </summary>
        Public Function ConfigurationIsValid(PolicyConfig As CLS_PolicyConfigInfo, PolicyFieldConfig As List(Of CLS_PolicyFieldConfigInfo)) As Boolean
            If PolicyConfig Is Nothing Then Throw New Exception("No se definió la configuración del libro de pólizas")
            If String.IsNullOrEmpty(PolicyConfig.Code) Then Throw New Exception("Es necesario definir un identificador de configuración")
            ' Rejecting an empty list here means each lookup below scans at least one entry.
            If PolicyFieldConfig Is Nothing OrElse PolicyFieldConfig.Count <= 0 Then Throw New Exception("No se definieron campos liga para el libro de pólizas")
            ' Each lookup returns the first entry that has its flag set. One entry flagged for
            ' several roles can therefore pass more than one of these checks.
            If GetGroupField(PolicyFieldConfig) Is Nothing Then Throw New Exception("Es necesario definir un campo de grupo para el libro de pólizas")
            If GetChargeField(PolicyFieldConfig) Is Nothing Then Throw New Exception("Es necesario definir un campo liga de cargos")
            If GetCreditField(PolicyFieldConfig) Is Nothing Then Throw New Exception("Es necesario definir un campo liga de créditos")
            If GetIdCapturaField(PolicyFieldConfig) Is Nothing Then Throw New Exception("Es necesario definir un campo liga de Identificador de captura")
            Return True
        End Function

        ''' <summary>
        ''' Scans in list order and returns the first entry with IsGroup set, or Nothing when the
        ''' list is Nothing or has no such entry. Later flagged entries are ignored: flags [False,
        ''' True, True] return the second entry.
        ''' </summary>
        Public Function GetGroupField(PolicyFieldConfig As List(Of CLS_PolicyFieldConfigInfo)) As CLS_PolicyFieldConfigInfo
            Dim m_FieldConfig As CLS_PolicyFieldConfigInfo = Nothing
            Try
                If PolicyFieldConfig IsNot Nothing Then
                    For Each m_Config As CLS_PolicyFieldConfigInfo In PolicyFieldConfig
                        If m_Config.IsGroup Then
                            m_FieldConfig = m_Config
                            Exit For
                        End If
                    Next
                End If
            Catch ex As Exception
                ' Any error raised during the scan is written to the console and rethrown as a new
                ' Exception: this prefix followed by the original message.
                Dim m_ErrorMessage As String = $"se produjo un error al obtener el campo de Grupo. {ex.Message}"
                Console.WriteLine(m_ErrorMessage)
                Throw New Exception(m_ErrorMessage)
            End Try
            Return m_FieldConfig
        End Function

        ''' <summary>
        ''' Same first-match scan as GetGroupField, keyed on IsCharge, with its own error prefix.
        ''' </summary>
        Public Function GetChargeField(PolicyFieldConfig As List(Of CLS_PolicyFieldConfigInfo)) As CLS_PolicyFieldConfigInfo
            Dim m_FieldConfig As CLS_PolicyFieldConfigInfo = Nothing
            Try
                If PolicyFieldConfig IsNot Nothing Then
                    For Each m_Config As CLS_PolicyFieldConfigInfo In PolicyFieldConfig
                        If m_Config.IsCharge Then
                            m_FieldConfig = m_Config
                            Exit For
                        End If
                    Next
                End If
            Catch ex As Exception
                Dim m_ErrorMessage As String = $"se produjo un error al obtener el campo liga de Cargos. {ex.Message}"
                Console.WriteLine(m_ErrorMessage)
                Throw New Exception(m_ErrorMessage)
            End Try
            Return m_FieldConfig
        End Function

        ''' <summary>
        ''' Same first-match scan, keyed on IsCredit.
        ''' </summary>
        Public Function GetCreditField(PolicyFieldConfig As List(Of CLS_PolicyFieldConfigInfo)) As CLS_PolicyFieldConfigInfo
            Dim m_FieldConfig As CLS_PolicyFieldConfigInfo = Nothing
            Try
                If PolicyFieldConfig IsNot Nothing Then
                    For Each m_Config As CLS_PolicyFieldConfigInfo In PolicyFieldConfig
                        If m_Config.IsCredit Then
                            m_FieldConfig = m_Config
                            Exit For
                        End If
                    Next
                End If
            Catch ex As Exception
                Dim m_ErrorMessage As String = $"se produjo un error al obtener el campo liga de Créditos. {ex.Message}"
                Console.WriteLine(m_ErrorMessage)
                Throw New Exception(m_ErrorMessage)
            End Try
            Return m_FieldConfig
        End Function

        ''' <summary>
        ''' Same first-match scan, keyed on IsIdCaptura.
        ''' </summary>
        Public Function GetIdCapturaField(PolicyFieldConfig As List(Of CLS_PolicyFieldConfigInfo)) As CLS_PolicyFieldConfigInfo
            Dim m_FieldConfig As CLS_PolicyFieldConfigInfo = Nothing
            Try
                If PolicyFieldConfig IsNot Nothing Then
                    For Each m_Config As CLS_PolicyFieldConfigInfo In PolicyFieldConfig
                        If m_Config.IsIdCaptura Then
                            m_FieldConfig = m_Config
                            Exit For
                        End If
                    Next
                End If
            Catch ex As Exception
                Dim m_ErrorMessage As String = $"se produjo un error al obtener el campo liga de Id de Captura. {ex.Message}"
                Console.WriteLine(m_ErrorMessage)
                Throw New Exception(m_ErrorMessage)
            End Try
            Return m_FieldConfig
        End Function

        Public Function GetSimpleHelpTable() As DataTable
            Return m_DAL.GetSimpleHelpTable()
        End Function

        ''' <summary>
        ''' Builds a folio by joining year digits, month digits and a five-digit counter, then
        ''' converting the text to Integer. Example: AnioProceso 2012, MesProceso 2,
        ''' m_IdCapturaContable 3. This gives year "12", month "02", process key "1202" and fallback
        ''' series "31202". A counter of 7 then yields 120200007.
        ''' </summary>
        Public Function GetNextFolio_Serie_AnioMesProceso(ByVal AnioProceso As Integer, ByVal MesProceso As Integer, ByVal m_IdCapturaContable As Integer) As Integer
            Dim tmp_mat As CLS_MatriculaInfo
            Dim blMat As CLS_MatriculaBAL
            Dim m_Serie As Integer
            Dim m_ConsultaSerie As String
            Dim NextFol As Integer = 0
            Dim m_AnioProceso As String
            Dim m_MesProceso As String
            Dim m_Proceso As String
            Try

                ' Mid works on the year's text and takes characters 3 and 4. A year with fewer
                ' than three digits gives an empty string.
                m_AnioProceso = Mid(AnioProceso, 3, 2) '2012 = 12
                m_MesProceso = Mid(MesProceso, 1, 2) '02 ,01

                ' Month 2 becomes "02". Months 10 to 12 already have two digits and stay
                ' unchanged.
                If Len(m_MesProceso) = 1 Then m_MesProceso = "0" & MesProceso.ToString.Trim

                m_Proceso = m_AnioProceso.ToString.Trim & m_MesProceso.ToString.Trim

                ' Series key with the capture id first: id 3, year "12" and month "02" give
                ' "31202".
                m_ConsultaSerie = String.Format("{0}{1}{2}", m_IdCapturaContable, m_AnioProceso, m_MesProceso)
                Dim m_Fol As Integer = 0

                blMat = New CLS_MatriculaBAL
                ' The counter is first looked up under the plain year-month key. The capture-id
                ' series is used only when that key has no record.
                tmp_mat = blMat.GetMatriculas(m_Proceso)
                If tmp_mat Is Nothing Then
                    tmp_mat = blMat.GetMatriculas(m_ConsultaSerie)
                    '/------------------------------------------------------------------------------
                    ' Si la Serie no existe, entonces es nueva
                    '/------------------------------------------------------------------------------
                    If tmp_mat Is Nothing Then
                        ' If the capture-id series has no record either, one is inserted with
                        ' NextFol 1 before its folio is read.
                        tmp_mat = New CLS_MatriculaInfo
                        tmp_mat.Serie = m_ConsultaSerie
                        ' Splits the series after its first character: "31202" gives "Palzo 3 del
                        ' 1202", while a capture id of 12 gives "Palzo 1 del 21202".
                        tmp_mat.Descripcion = "Palzo " & Mid(m_ConsultaSerie, 1, 1) & " del " & Mid(m_ConsultaSerie, 2, 10)
                        tmp_mat.NextFol = 1
                        blMat.Insert(tmp_mat)
                    End If
                    ' GetFolio is called before UpdateFol runs on the same series, so the number
                    ' used comes from that earlier read. The else branch follows the same order.
                    m_Fol = blMat.GetFolio(m_ConsultaSerie)
                    blMat.UpdateFol(m_ConsultaSerie)
                Else
                    m_Fol = blMat.GetFolio(m_Proceso)
                    blMat.UpdateFol(m_Proceso)
                End If

                Dim m_S_Fol As String = m_Fol.ToString.Trim
                ' Text concatenation followed by implicit conversion to Integer: "1202" & "00007"
                ' becomes 120200007. PadLeft never shortens, so a six-digit counter adds a digit.
                ' With a year part of 22 or above, for example "2201" & "100000", the result
                ' exceeds Integer.MaxValue and the conversion throws into the Catch below.
                NextFol = m_Proceso & m_S_Fol.PadLeft(5, "0"c)
                m_Serie = NextFol
            Catch ex As Exception
                ' Errors from the lookups, the insert or the conversion all surface as one
                ' exception with this prefix.
                Dim m_ErrorMessage As String = String.Format("Ocurrió un error al obtener el siguiente numero de Folio. {0}", ex.Message)
                Console.WriteLine(m_ErrorMessage)
                Throw New Exception(m_ErrorMessage)
            End Try
            Return m_Serie
        End Function

        ''' <summary>
        ''' Returns the configuration Id; when the incoming Id is 0, that Id comes from the header
        ''' layer's Insert. Validation throws instead of returning False, so the writes below run
        ''' only with a header and all four required field roles present.
        ''' </summary>
        Public Function Save(PolicyConfigInfo As CLS_PolicyConfigInfo, Fields As List(Of CLS_PolicyFieldConfigInfo)) As Integer
            Try

                If ConfigurationIsValid(PolicyConfigInfo, Fields) Then
                    If PolicyConfigInfo.Id = 0 Then
                        PolicyConfigInfo.Id = m_DAL.Insert(PolicyConfigInfo)
                    Else
                        m_DAL.Update(PolicyConfigInfo)
                    End If

                    ' After validation, Fields is never empty, so this guard always passes. Every
                    ' entry is stamped with the header Id before insertion, which ties a new
                    ' configuration's fields to the Id Insert just returned.
                    If Fields IsNot Nothing AndAlso Fields.Count > 0 Then
                        ' Existing rows are cleared and all entries reinserted, so the saved list
                        ' replaces the stored one rather than merging. The calls are made one
                        ' after another, and this method undoes none of them if a later one fails.
                        m_FieldLayer.ClearFields(PolicyConfigInfo.Id)
                        For Each m_FieldInfoConfig As CLS_PolicyFieldConfigInfo In Fields
                            m_FieldInfoConfig.ConfigurationId = PolicyConfigInfo.Id
                            m_FieldLayer.Insert(m_FieldInfoConfig)
                        Next
                    End If

                    Return PolicyConfigInfo.Id
                End If

            Catch ex As Exception
                Dim m_ErrorMessage As String = String.Format("Ocurrió un error al guardar la configuración del libro de pólizas. {0}", ex.Message)
                Console.WriteLine(m_ErrorMessage)
                Throw New Exception(m_ErrorMessage)
            End Try
        End Function

        ''' <summary>
        ''' Elimina una configuración. La marcará como inactiva
        ''' </summary>
        Public Function Delete(ByVal PolicyConfigInfo As CLS_PolicyConfigInfo) As Boolean
            Try
                ' A positive Id is negated, so 15 becomes -15, and the header row is updated with
                ' it. An Id that is already negative is sent unchanged, and the caller's object
                ' keeps the negative Id. A Nothing object or an Id of 0 throws, and the Catch puts
                ' the deletion prefix in front of that message.
                If PolicyConfigInfo IsNot Nothing AndAlso PolicyConfigInfo.Id <> 0 Then
                    If PolicyConfigInfo.Id > 0 Then
                        PolicyConfigInfo.Id *= -1
                    End If
                    m_DAL.Update(PolicyConfigInfo)
                    Return True
                Else
                    Throw New Exception("No se definió un objeto para eliminar")
                End If
            Catch ex As Exception
                Dim m_ErrorMessage As String = $"No se pudo eliminar la configuración. {ex.Message}"
                Console.WriteLine(m_ErrorMessage)
                Throw New Exception(m_ErrorMessage)
            End Try
        End Function

        Public Function GetGroupHelpDocuments(PolicyConfigInfo As CLS_PolicyConfigInfo, PolicyFieldList As List(Of CLS_PolicyFieldConfigInfo)) As DataTable
            ' Passes the configuration and its field list together to the header layer, which
            ' builds the table.
            Return m_DAL.GetGroupHelpDocuments(PolicyConfigInfo, PolicyFieldList)
        End Function

        ''' <summary>
        ''' Fixed texts and flags exposed through IInternalBook. FixedHeaderTable returns True
        ''' directly and does not read the m_FixedTableName constant.
        ''' </summary>
        Public ReadOnly Property BookName As String Implements IInternalBook.BookName
            Get
                Return "Libro Interno Gestión de Pólizas"
            End Get
        End Property

        Public ReadOnly Property BookDescription As String Implements IInternalBook.BookDescription
            Get
                Return "Libro Interno de Gestión de Pólizas Contables"
            End Get
        End Property

        Public ReadOnly Property Version As String Implements IInternalBook.Version
            Get
                Return "1.0"
            End Get
        End Property

        Public ReadOnly Property FixedHeaderTable As Boolean Implements IInternalBook.FixedHeaderTable
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Each call builds a new collection of seven read-only header ("E") fields, stacked at X 5
        ''' with Y rising by 20 from 5 to 125.
        ''' </summary>
        Public Function GetTemplateFieldStruct() As CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
            Dim m_Template_Field_Array As CLS_Template_Field_Collection = Nothing
            Try
                Dim tmp_Template_Field_Array As New CLS_Template_Field_Collection
                Dim m_Field As New CLS_Template_Fields
                ' BaseField and Unique are set only on this first field. The other six keep their
                ' defaults.
                m_Field.BaseField = 1
                m_Field.Coord_X = 5
                m_Field.Coord_Y = 5
                m_Field.Description = "Libro"
                m_Field.FieldName = "Libro"
                m_Field.FieldType = enumCoreSQLDataTypes.dtString
                m_Field.isMandatory = True                                          'Obligatoria
                m_Field.Length = 50                                                 'Longitud
                m_Field.Letter = String.Empty                                                'Letra asignada
                m_Field.Read_Only = True                                            ' Solo lectura?
                m_Field.SectionType = "E"c
                m_Field.TabIndex = 0                              'Tipo de sección a la que pertenece E=Encabezado Ó G=Grid
                m_Field.Unique = True
                tmp_Template_Field_Array.Add(m_Field)

                m_Field = New CLS_Template_Fields
                m_Field.Coord_X = 5
                m_Field.Coord_Y = 25
                m_Field.Description = "Descripcion"
                m_Field.FieldName = "Descripcion"
                m_Field.FieldType = enumCoreSQLDataTypes.dtString
                m_Field.isMandatory = True                                          'Obligatoria
                m_Field.Length = 50                                                 'Longitud
                m_Field.Letter = String.Empty                                                'Letra asignada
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
                ' Letters run E, F, G and H for CR, Fecha, FolioPoliza and Serie, then J for
                ' Folio. Libro and Descripcion are left without a letter.
                m_Field.Letter = "E"                                                'Letra asignada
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
                m_Field.Letter = "F"                                                'Letra asignada
                m_Field.Read_Only = True                                            ' Solo lectura?
                m_Field.SectionType = "E"c
                m_Field.TabIndex = 12                             'Tipo de sección a la que pertenece E=Encabezado Ó G=Grid
                tmp_Template_Field_Array.Add(m_Field)

                m_Field = New CLS_Template_Fields
                m_Field.Coord_X = 5
                m_Field.Coord_Y = 85
                m_Field.Description = "FolioPoliza"
                m_Field.FieldName = "FolioPoliza"
                m_Field.FieldType = enumCoreSQLDataTypes.dtSQLNumeric_int
                m_Field.isMandatory = True                                          'Obligatoria
                m_Field.Length = 50                                                 'Longitud
                m_Field.Letter = "G"                                                'Letra asignada
                m_Field.Read_Only = True                                            ' Solo lectura?
                m_Field.SectionType = "E"c
                m_Field.TabIndex = 16                             'Tipo de sección a la que pertenece E=Encabezado Ó G=Grid
                tmp_Template_Field_Array.Add(m_Field)

                m_Field = New CLS_Template_Fields
                m_Field.Coord_X = 5
                m_Field.Coord_Y = 105
                m_Field.Description = "Serie"
                m_Field.FieldName = "Serie"
                m_Field.FieldType = enumCoreSQLDataTypes.dtSQLNumeric_int
                m_Field.isMandatory = True                                          'Obligatoria
                m_Field.Length = 50                                                 'Longitud
                m_Field.Letter = "H"                                                'Letra asignada
                m_Field.Read_Only = True                                            ' Solo lectura?
                m_Field.SectionType = "E"c
                m_Field.TabIndex = 20                             'Tipo de sección a la que pertenece E=Encabezado Ó G=Grid
                tmp_Template_Field_Array.Add(m_Field)

                m_Field = New CLS_Template_Fields
                m_Field.Coord_X = 5
                m_Field.Coord_Y = 125
                m_Field.Description = "Folio"
                m_Field.FieldName = "Folio"
                m_Field.FieldType = enumCoreSQLDataTypes.dtSQLNumeric_int
                m_Field.isMandatory = True                                          'Obligatoria
                m_Field.Length = 50                                                 'Longitud
                m_Field.Letter = "J"                                                'Letra asignada
                m_Field.Read_Only = True                                            ' Solo lectura?
                m_Field.SectionType = "E"c
                ' Folio gets the same TabIndex as Serie above, 20.
                m_Field.TabIndex = 20                             'Tipo de sección a la que pertenece E=Encabezado Ó G=Grid
                tmp_Template_Field_Array.Add(m_Field)

                Return tmp_Template_Field_Array
            Catch ex As Exception
                Console.WriteLine("No se pudo crear la estructura para el libro. " & ex.Message)
                ' The exception is rethrown after logging, so a caller receives either the
                ' complete collection or an exception.
                Throw ex
            End Try
            Return m_Template_Field_Array
        End Function
    End Class
End Namespace
