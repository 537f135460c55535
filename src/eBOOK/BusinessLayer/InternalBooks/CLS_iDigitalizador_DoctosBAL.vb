' Gives access to the book of scanned files attached during the signature cycle. Callers set
' ConnectionString, and all data methods pass through the m_iDigitalizador_DoctosDAL field, so
' they all share that connection string. Only GetEntityObject and Save catch and rewrap errors;
' the other methods let data-layer exceptions through unchanged. AlterTable_iDigitalizador alters
' the book's header table through a separate system connection. GetTemplateFieldStruct builds the
' header field layout the book declares through IInternalBook.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports System.Data.SqlClient
Imports System.Text
Imports System.Collections.Generic
Imports System.Math
Imports LORVAVEX.MINETRA.CoreFoundation.XFIR.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.InternalBooks
Imports System.Windows.Forms
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.InternalBooks

Namespace eBook.BusinessLayer.InternalBooks

    ''' <summary>
    ''' Business wrapper for the book of scanned attachments in the signature workflow. Data calls
    ''' go through the m_iDigitalizador_DoctosDAL instance.
    ''' </summary>
    Public Class CLS_iDigitalizador_DoctosBAL

        Inherits CLS_InternalBook
        Implements IInternalBook

        Public Const m_BookName As String = "iDigitalizador_Doctos"
        Public Const m_BookDescription As String = "Digitalizador de archivos adjuntos durante el ciclo de firmas."
        Public Const m_Version As String = "4.0.9.5"
        Public Const SubSetName As String = "SubSet-iPasosFlujoDeTrabajo"
        ''' <summary>
        ''' Passes straight to the data-layer field; data methods called before this is set run with
        ''' whatever connection string the data layer starts with.
        ''' </summary>
        Public Property ConnectionString() As String
            Get
                Return m_iDigitalizador_DoctosDAL.ConnectionString
            End Get
            Set(ByVal Value As String)
                m_iDigitalizador_DoctosDAL.ConnectionString = Value
            End Set
        End Property 'ConnectionString

        Private m_iDigitalizador_DoctosDAL As New CLS_iDigitalizador_DoctosDAL

        Public Const m_FixedTableName As Boolean = True

        ''' <summary>
        ''' Goes through m_iDigitalizador_DoctosDAL, so a ConnectionString set on
        ''' this object reaches this call.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_iDigitalizador_DoctosInfo
            Try
                Return m_iDigitalizador_DoctosDAL.GetEntityObject(Id)
            Catch ex As Exception
                Dim msg As String = String.Format("Error trying to get PkiDDigitalizador_Doctos={0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function 'GetEntityObject

        ''' <summary>
        ''' Passes through with no Try, so callers get the data layer's DataTable or its exception
        ''' as is; the same holds for every method below except Save.
        ''' </summary>
        Public Function GetDigitalDocumentsByDocId(ByVal CicloId As Integer, ByVal DocId As Integer, ByVal GrupoFirmanteId As Integer) As DataTable
            Return m_iDigitalizador_DoctosDAL.GetDigitalDocumentsByDocId(CicloId, DocId, GrupoFirmanteId)
        End Function

        Public Function GetDigitalDocuments69ByDocId(ByVal BookId As Integer, ByVal DocId As Integer, ByVal GrupoFirmanteId As Integer) As DataTable
            Return m_iDigitalizador_DoctosDAL.GetDigitalDocuments69ByDocId(BookId, DocId, GrupoFirmanteId)
        End Function


        ''' <summary>
        ''' Save writes a freshly inserted id back into the entity, so a later Save of the same
        ''' object sees a non-zero Id and takes the Update path.
        ''' </summary>
        Public Function Save(ByVal EntityObject As CLS_iDigitalizador_DoctosInfo) As Integer
            Dim newId As Integer = 0
            Try
                If Not EntityObject Is Nothing Then
                    Dim info As CLS_iDigitalizador_DoctosInfo = EntityObject
                    If (EntityObject.Id = 0) Then
                        newId = m_iDigitalizador_DoctosDAL.Insert(EntityObject)
                        EntityObject.Id = newId
                    Else
                        m_iDigitalizador_DoctosDAL.Update(EntityObject)
                        newId = info.Id
                    End If
                    Return newId
                Else
                    ' Thrown inside the Try, so the caller receives "Error trying to get
                    ' Save=Saving null instance".
                    Throw New Exception("Saving null instance")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("Error trying to get Save={0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Besides the row id, the delete is also keyed by the cycle and the signer group, which
        ''' the data layer receives unchanged.
        ''' </summary>
        Public Function Delete(ByVal Id As Integer, ByVal CicloId As Integer, ByVal GrupoFirmanteId As Integer) As Integer
            Return m_iDigitalizador_DoctosDAL.Delete(Id, CicloId, GrupoFirmanteId)
        End Function

        Public Function DeleteByNumDoc(ByVal Id As Integer) As Integer
            Return m_iDigitalizador_DoctosDAL.DeleteByNumDoc(Id)
        End Function

        Public Function GetDocumentFileFromDb(ByVal Folio As Integer) As Byte()
            Return m_iDigitalizador_DoctosDAL.GetDocumentFileFromDb(Folio)
        End Function

        Public Function GetDeleteRule(ByVal CicloId As Integer, ByVal GrupoFirmanteId As Integer) As Boolean
            Return m_iDigitalizador_DoctosDAL.GetDeleteRule(CicloId, GrupoFirmanteId)
        End Function

        Public Function DeletedIndicatorByNumDoc(ByVal Id As Integer) As Integer
            Return m_iDigitalizador_DoctosDAL.DeletedIndicatorByNumDoc(Id)
        End Function

#Region " Implements IInternalBook "

        ReadOnly Property BookName() As String Implements IInternalBook.BookName
            Get
                Return m_BookName
            End Get
        End Property


        ReadOnly Property BookDescription() As String Implements IInternalBook.BookDescription
            Get
                Return m_BookDescription
            End Get
        End Property 'BookDescription


        ReadOnly Property Version() As String Implements IInternalBook.Version
            Get
                Return m_Version
            End Get
        End Property 'Version

        ReadOnly Property FixedHeaderTable() As Boolean Implements IInternalBook.FixedHeaderTable
            Get
                Return True
            End Get
        End Property 'FixedHeaderTable

        ''' <summary>
        ''' Adds the GrupoId and DeleteRule columns, both nchar(50) NULL with a default of 'Public',
        ''' to the header table that CLS_MAESTRA names for this book. It uses the global system
        ''' connection string, not this object's ConnectionString.
        ''' </summary>
        Public Sub AlterTable_iDigitalizador()
            Try
                Dim HeaderTableName = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA().GetHeaderTableName(CLS_iDigitalizador_DoctosBAL.m_BookName)
                Dim Sql As New StringBuilder
                ' The default constraint is named DF_<table>_<column>. Because both columns are
                ' nullable and no WITH VALUES is given, rows that already exist keep NULL; only
                ' later inserts that omit the column get 'Public'.
                Sql.AppendLine(String.Format("ALTER TABLE [dbo].[{0}] ADD [{1}] [nchar] (50) NULL", HeaderTableName, "GrupoId"))
                Sql.AppendLine("")
                Sql.AppendLine(String.Format("ALTER TABLE [dbo].[{0}] ADD CONSTRAINT [DF_{0}_{1}]  DEFAULT ('Public') FOR [{1}]", HeaderTableName, "GrupoId"))
                Sql.AppendLine("")
                Sql.AppendLine("")
                ' Formatting an empty pattern ignores the arguments, so this line adds only a line
                ' break to the batch.
                Sql.AppendLine(String.Format("", HeaderTableName, "GrupoId"))
                Sql.AppendLine("")

                Sql.AppendLine(String.Format("ALTER TABLE [dbo].[{0}] ADD [{1}] [nchar] (50) NULL", HeaderTableName, "DeleteRule"))
                Sql.AppendLine("")
                Sql.AppendLine(String.Format("ALTER TABLE [dbo].[{0}] ADD CONSTRAINT [DF_{0}_{1}]  DEFAULT ('Public') FOR [{1}]", HeaderTableName, "DeleteRule"))
                Sql.AppendLine("")

                ' All the statements run as one batch. Once a column exists, SQL Server rejects a
                ' second ADD of it, so a repeat run fails and the Catch rethrows the error.
                SQLDisconectedSchema.ExecuteNonQuery(Sql.ToString(), LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' The layout works like the notes book's, but each entry has six columns with the section
        ''' letter at index 5, and no column sets mandatory status.
        ''' </summary>
        Public Function GetTemplateFieldStruct() As CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
            Dim TemplateFields As New CLS_Template_Field_Collection

            Dim lTemp As New List(Of String)

            lTemp.Add(String.Format("{0},{1},{2},{3},{4},{5}", "Folio", "Folio", "System.String", "50", "null", "E"))
            lTemp.Add(String.Format("{0},{1},{2},{3},{4},{5}", "IdCiclo", "IdCiclo", "System.Int32", "null", "null", "E"))
            lTemp.Add(String.Format("{0},{1},{2},{3},{4},{5}", "DocumentosId", "DocumentosId", "System.Decimal", "null", "null", "E"))
            lTemp.Add(String.Format("{0},{1},{2},{3},{4},{5}", "Nombre_del_documento", "Nombre_del_documento", "System.String", "null", "null", "E"))
            lTemp.Add(String.Format("{0},{1},{2},{3},{4},{5}", "idGpoFirmante", "idGpoFirmante", "System.Int32", "null", "null", "E"))
            lTemp.Add(String.Format("{0},{1},{2},{3},{4},{5}", "idDocOriginal", "idDocOriginal", "System.Int32", "null", "null", "E"))
            lTemp.Add(String.Format("{0},{1},{2},{3},{4},{5}", "USUARIO", "USUARIO", "System.String", "50", "null", "E"))
            lTemp.Add(String.Format("{0},{1},{2},{3},{4},{5}", "FECHAHORA", "FECHAHORA", "System.DateTime", "null", "null", "E"))
            lTemp.Add(String.Format("{0},{1},{2},{3},{4},{5}", "DOCUMENTO", "DOCUMENTO", "System.Object", "null", "null", "E"))

            Dim des As String
            Dim yPos As Double
            Dim tabIndex As Double
            Dim incTab As Double = 5

            ' The nine fields land at Y 25, 45 … 185 and tab indexes 5 … 45, all at X 5.
            yPos = 5
            Dim incY As Double = 20
            tabIndex = 0
            Dim sp() As String
            For Each k As String In lTemp
                Dim tmpT As CLS_Template_Fields = New CLS_Template_Fields()
                sp = k.Split(",")

                yPos = yPos + incY
                tabIndex = tabIndex + incTab
                tmpT.Coord_X = 5
                tmpT.Coord_Y = yPos
                tmpT.TabIndex = tabIndex
                tmpT.Hide = False
                ' Hard-coded, so every field in this book is optional whatever the entry says.
                tmpT.isMandatory = False
                tmpT.FieldName = sp(0)
                tmpT.Description = sp(1)
                des = sp(2)

                ' DOCUMENTO is declared "System.Object", which matches no Case, so its FieldType
                ' is not assigned here.
                Select Case des
                    Case "System.DateTime"
                        tmpT.FieldType = "SqlDateTime"
                        Exit Select
                    Case "System.Int32"
                        tmpT.FieldType = "System.Int32"
                        Exit Select
                    Case "System.Memo"
                        tmpT.FieldType = "System.Memo"
                        tmpT.Letter = String.Empty
                        Exit Select
                    Case "System.Decimal"
                        tmpT.FieldType = "System.Decimal"
                        Exit Select
                    Case "System.Double"
                        tmpT.FieldType = "System.Double"
                        Exit Select
                    Case "System.String"
                        tmpT.FieldType = "System.String"
                        Exit Select
                End Select

                If sp(3) <> "null" Then tmpT.Length = sp(3)
                If sp(4) <> "null" Then tmpT.BaseField = sp(4)
                ' Folio (50), USUARIO (50) and the fields with no length all get width 112; only a
                ' length over 112 would widen a field.
                tmpT.Width = If(sp(3) <> "null" AndAlso CInt(sp(3)) > 112, CInt(sp(3)), 112)
                tmpT.Read_Only = False
                tmpT.DefaultValue = String.Empty
                If sp(5) = "E" Then  'Encabezado
                    tmpT.SectionType = "E"
                    tmpT.ActualizaChecka = True
                ElseIf sp(5) = "D" Then 'Detalle
                    tmpT.SectionType = "D"
                    tmpT.ActualizaChecka = True
                End If

                TemplateFields.Add(tmpT)
            Next

            Return TemplateFields
        End Function

#End Region

    End Class 'CLS_iDigitalizador_DoctosBAL

End Namespace
