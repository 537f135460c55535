' Gives the rest of eBOOK access to the notes book of the signature cycle. Callers set
' ConnectionString first, then read, save, delete or cancel notes. Every call goes to the one
' data-layer object held in m_iCicloFirmaDocNotasDAL, so they all share its connection string.
' GetEntityObject, getNotasByIdDoc and Save print any failure to the console and rethrow it as a
' plain Exception that carries the original message. Delete and CancelarNota let data-layer
' exceptions through unchanged.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports System.Data.SqlClient

Namespace eBook.BusinessLayer.InternalBooks

    ''' <summary>
    ''' Business wrapper for the notes book. Every data call goes through the single m_iCicloFirmaDocNotasDAL instance,
    ''' so the connection string set here applies to all of them.
    ''' </summary>
    Public Class CLS_iCicloFirmaDocNotasBAL

        Inherits CLS_InternalBook
        Implements IInternalBook

        Public Const m_BookName As String = "iCicloFirmaDocNotas"
        ''' <summary>
        ''' Reads and writes straight through to the data-layer field, so it must be set before any
        ''' data call made through this object.
        ''' </summary>
        Public Property ConnectionString() As String
            Get
                Return m_iCicloFirmaDocNotasDAL.ConnectionString
            End Get
            Set(ByVal Value As String)
                m_iCicloFirmaDocNotasDAL.ConnectionString = Value
            End Set
        End Property

        Private m_iCicloFirmaDocNotasDAL As New CLS_iCicloFirmaDocNotasDAL

        Public Const m_BookDescription As String = "Book para almacenar las Notas/Observaciones de cada Documento en el ciclo de firmas."
        Public Const m_Version As String = "4.4.7.2"
        Public Const m_FixedTableName As Boolean = True

        ''' <summary>
        ''' The caught exception is replaced, so callers get only System.Exception whose text is
        ''' "Error trying to get PkidDocCicloFirma=" followed by the original message; the original
        ''' type is not kept.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_iCicloFirmaDocNotasInfo
            Try
                Return m_iCicloFirmaDocNotasDAL.GetEntityObject(Id)
            Catch ex As Exception
                Dim msg As String = String.Format("Error trying to get PkidDocCicloFirma={0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        Public Function getNotasByIdDoc(ByVal IdCiclo As Integer, ByVal IdDocumento As Integer) As DataTable
            Try
                Return m_iCicloFirmaDocNotasDAL.GetNotasByIdDoc(IdCiclo, IdDocumento)
            Catch ex As Exception
                Dim msg As String = String.Format("Error trying getNotasByIdDoc={0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' An Id of 0 means a new row: Insert runs and its returned id becomes the result, but this
        ''' method does not write that id back into the entity. Any other Id runs Update and returns
        ''' that Id unchanged.
        ''' </summary>
        Public Function Save(ByVal iCicloFirmaDocNotasInfo As CLS_iCicloFirmaDocNotasInfo) As Integer
            Dim newId As Integer = 0
            Try
                If Not iCicloFirmaDocNotasInfo Is Nothing Then
                    Dim info As CLS_iCicloFirmaDocNotasInfo = iCicloFirmaDocNotasInfo
                    If (iCicloFirmaDocNotasInfo.Id = 0) Then
                        newId = m_iCicloFirmaDocNotasDAL.Insert(iCicloFirmaDocNotasInfo)
                    Else
                        m_iCicloFirmaDocNotasDAL.Update(iCicloFirmaDocNotasInfo)
                        newId = info.Id
                    End If
                    Return newId
                Else
                    ' This is thrown inside the Try, so the Catch below rewraps it and the caller
                    ' sees "Error trying to get Save=Saving null instance".
                    Throw New Exception("Saving null instance")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("Error trying to get Save={0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' There is no Try here, so data-layer exceptions reach the caller as they are, and the
        ''' integer returned is whatever the data layer reports.
        ''' </summary>
        Public Function Delete(ByVal Id As Integer) As Integer
            Return m_iCicloFirmaDocNotasDAL.Delete(Id)
        End Function

        Public Function CancelarNota(ByVal Id As Integer) As Integer
            Return m_iCicloFirmaDocNotasDAL.CancelarNota(Id)
        End Function

#Region "Implements"

        ReadOnly Property BookName() As String Implements IInternalBook.BookName
            Get
                Return m_BookName
            End Get
        End Property

        ''' <summary>
        ''' Returns its own literal rather than m_BookDescription, so changing one text does not
        ''' change the other; Version and m_Version work the same way.
        ''' </summary>
        ReadOnly Property BookDescription() As String Implements IInternalBook.BookDescription
            Get
                Return "Book para almacenar las Notas/Observaciones de cada Documento en el ciclo de firmas."
            End Get
        End Property

        ReadOnly Property Version() As String Implements IInternalBook.Version
            Get
                Return "4.4.7.2"
            End Get
        End Property

        ReadOnly Property FixedHeaderTable() As Boolean Implements IInternalBook.FixedHeaderTable
            Get
                Return True
            End Get
        End Property

        Public Shadows Function GetTemplateFieldStruct() As CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
            Dim TemplateFields As New CLS_Template_Field_Collection
            Dim lTemp As New List(Of String)

            ' Each entry has seven comma-separated columns: name, description, .NET type, length
            ' or "null", base field or "null", Mandatory/Optional, and section letter. A comma
            ' inside any value would shift every later column after Split.
            lTemp.Add(String.Format("{0},{1},{2},{3},{4},{5},{6}", "idCiclo", "idCiclo", "System.Int32", "null", "null", "Optional", "E"))
            lTemp.Add(String.Format("{0},{1},{2},{3},{4},{5},{6}", "IdDocOriginal", "IdDocOriginal", "System.Int32", "null", "null", "Optional", "E"))
            lTemp.Add(String.Format("{0},{1},{2},{3},{4},{5},{6}", "idGpoFirmante", "idGpoFirmante", "System.Int32", "null", "null", "Optional", "E"))
            lTemp.Add(String.Format("{0},{1},{2},{3},{4},{5},{6}", "idGpoUsuSolicitante", "idGpoUsuSolicitante", "System.String", "50", "null", "Optional", "E"))
            lTemp.Add(String.Format("{0},{1},{2},{3},{4},{5},{6}", "Usuario", "Usuario", "System.String", "100", "null", "Optional", "E"))
            lTemp.Add(String.Format("{0},{1},{2},{3},{4},{5},{6}", "FechaHora", "FechaHora", "System.DateTime", "null", "null", "Optional", "E"))

            Dim des As String
            Dim yPos As Double
            Dim tabIndex As Double
            Dim incTab As Double = 5

            ' Y starts at 5 and grows by 20 before each field is placed, so the six fields sit at
            ' Y 25, 45 … 125, with tab indexes 5, 10 … 30, all at X 5.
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
                ' Only the exact text "Mandatory" sets this; every entry above is "Optional", so
                ' none of the six fields is mandatory.
                tmpT.isMandatory = If(sp(5) = "Mandatory", True, False)
                tmpT.FieldName = sp(0)
                tmpT.Description = sp(1)
                des = sp(2)

                ' DateTime maps to "SqlDateTime" and the other listed types keep their names; a
                ' type with no matching Case leaves FieldType unassigned here.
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
                ' AndAlso keeps CInt away from "null". The width is the length when it is over
                ' 112, otherwise 112, so both idGpoUsuSolicitante (50) and Usuario (100) get 112.
                tmpT.Width = If(sp(3) <> "null" AndAlso CInt(sp(3)) > 112, CInt(sp(3)), 112)
                tmpT.Read_Only = False
                tmpT.DefaultValue = String.Empty
                ' A letter other than E or D leaves SectionType and ActualizaChecka unassigned;
                ' every entry here uses E.
                If sp(6) = "E" Then  'Encabezado
                    tmpT.SectionType = "E"
                    tmpT.ActualizaChecka = True
                ElseIf sp(6) = "D" Then 'Detalle
                    tmpT.SectionType = "D"
                    tmpT.ActualizaChecka = True
                End If

                TemplateFields.Add(tmpT)
            Next

            Return TemplateFields
        End Function

#End Region

    End Class

End Namespace
