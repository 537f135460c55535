' Manages a sender catalog as an internal book. It describes a three-field header template, seeds
' one default header row when the book's header table is empty, and forwards reads, lookups and
' saves to a single data-layer object. It can also find or register a help lookup over the book's
' header table. The ConnectionString property reads and writes that same data-layer instance,
' which is also what the overloads without a connection string or transaction argument call. Each
' CRUD method comes in up to three overloads: no argument, an explicit connection string, or an
' open SqlTransaction.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks

Namespace eBOOK.BusinessLayer.InternalBooks

    Public Class CLS_Sender_BAL
        Inherits CLS_InternalBook
        Implements IInternalBook

#Region "Atributos"

        ''' <summary>
        ''' One data-layer instance is created per business object and shared by every CRUD overload
        ''' and by the ConnectionString property.
        ''' </summary>
        Protected m_Sender_DAL As New CLS_Sender_DAL

#End Region

#Region "Propiedades"

        Public Property ConnectionString As String
            Get
                Return m_Sender_DAL.ConnectionString
            End Get
            Set(value As String)
                m_Sender_DAL.ConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' The "Sender" literal here is the same name passed to CLS_BookDataset and
        ''' CLS_Book.GetBook below, so these values must stay equal.
        ''' </summary>
        Public ReadOnly Property BookName As String Implements IInternalBook.BookName
            Get
                Return "Sender"
            End Get
        End Property

        Public ReadOnly Property BookDescription As String Implements IInternalBook.BookDescription
            Get
                Return "Senders"
            End Get
        End Property

        Public ReadOnly Property Version As String Implements IInternalBook.Version
            Get
                Return "1.0.0.0"
            End Get
        End Property
        Public ReadOnly Property FixedHeaderTable As Boolean Implements IInternalBook.FixedHeaderTable
            Get
                Return True
            End Get
        End Property

#End Region

#Region "Funciones Publicas"

        ''' <summary>
        ''' Returns the header ("E") fields in display order. Each field's Coord_Y is computed from
        ''' collection.Count before that field is added, which stacks them 21 units apart: 5, then
        ''' 26, then 47. Reordering the Add calls therefore also moves the fields on screen.
        ''' </summary>
        Public Function GetTemplateFieldStruct() As CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
            Dim collection As CLS_Template_Field_Collection = New CLS_Template_Field_Collection()
            Dim templateField As CLS_Template_Fields
            templateField = New CLS_Template_Fields
            ' Sender_Code is the only mandatory Text field and, unlike the other two, gets no
            ' Length or TabIndex.
            templateField.Description = "Sender_Code"
            templateField.SectionType = "E"
            templateField.isMandatory = True
            templateField.FieldType = "Text"
            templateField.FieldName = "Sender_Code"
            templateField.Coord_X = 5
            templateField.Coord_Y = 5 + (collection.Count * 21)
            templateField.Width = 112
            collection.Add(templateField)

            templateField = New CLS_Template_Fields
            templateField.Description = "Sender_Name"
            templateField.SectionType = "E"
            templateField.isMandatory = True
            templateField.FieldType = "NVarchar"
            templateField.Length = 100
            templateField.TabIndex = 4
            templateField.FieldName = "Sender_Name"
            templateField.Coord_X = 5
            templateField.Coord_Y = 5 + (collection.Count * 21)
            templateField.Width = 112
            collection.Add(templateField)

            ' Address is the one field left optional, because isMandatory is not set.
            templateField = New CLS_Template_Fields
            templateField.Description = "Address"
            templateField.SectionType = "E"
            templateField.FieldType = "NVarchar"
            templateField.Length = 5000
            templateField.TabIndex = 8
            templateField.FieldName = "Address"
            templateField.Coord_X = 5
            templateField.Coord_Y = 5 + (collection.Count * 21)
            templateField.Width = 112
            collection.Add(templateField)

            Return collection
        End Function

        ''' <summary>
        ''' Seeds the header table only when it exists and has zero rows. Repeated calls therefore
        ''' add no duplicate default rows, and a missing header table is skipped silently.
        ''' </summary>
        Public Sub InsertaRegistrosDefault()
            Try
                Dim bd As New CLS_BookDataset("Sender")
                If bd.HeaderTable IsNot Nothing AndAlso
                   bd.HeaderTable.Rows.Count = 0 Then
                    Dim r As DataRow = bd.HeaderTable.NewRow()
                    r("Sender_Code") = "FOVISSSTE"
                    r("Sender_Name") = "ADMINISTRADOR DEL FONDO DE LA VIVIENDA DEL ISSSTE"
                    r("Address") = "Residencial Villa Coapa, 14390"
                    bd.HeaderTable.Rows.Add(r)

                    ' Persists the new row. Without this call, the row would exist only in the
                    ' in-memory DataTable.
                    bd.Update()
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
#End Region

#Region "Metodos CRUD"

        Public Function GetEntityObject(ByVal Id As Integer) As CLS_Sender_Info
            Return m_Sender_DAL.GetEntityObject(Id)
        End Function

        Public Function GetEntityObject(ByVal Id As Integer, ByVal ConnectionString As String) As CLS_Sender_Info
            Return m_Sender_DAL.GetEntityObject(Id, ConnectionString)
        End Function

        Public Function GetSenders(ByVal ConnectionString As String) As DataTable
            Return m_Sender_DAL.GetSenders(ConnectionString)
        End Function

        Public Function GetSenders() As DataTable
            Return m_Sender_DAL.GetSenders()
        End Function

        Public Function GetId(ByVal Code As String) As Integer
            Return m_Sender_DAL.GetId(Code)
        End Function

        Public Function GetId(ByVal Code As String, ByVal ConnectionString As String) As Integer
            Return m_Sender_DAL.GetId(Code, ConnectionString)
        End Function

        Public Function GetId(ByVal Code As String, ByVal Transact As SqlTransaction) As Integer
            Return m_Sender_DAL.GetId(Code, Transact)
        End Function

        ''' <summary>
        ''' Treats any Id greater than zero as existing, so a lookup that returns 0 or a negative
        ''' number counts as absent. The result depends entirely on what GetId returns.
        ''' </summary>
        Public Overloads Function SenderExists(ByVal Code As String) As Boolean
            Return (GetId(Code) > 0)
        End Function

        Public Overloads Function SenderExists(ByVal Code As String, ByVal ConnectionString As String) As Boolean
            Return (GetId(Code, ConnectionString) > 0)
        End Function

        Public Overloads Function SenderExists(ByVal Code As String, ByVal Transact As SqlTransaction) As Boolean
            Return (GetId(Code, Transact) > 0)
        End Function

        ''' <summary>
        ''' Chooses insert or update from the entity's Id. An Id of 0 inserts and returns whatever
        ''' Insert yields. Any other Id updates and returns that Id when Update reports more than
        ''' zero rows, otherwise 0. For example, Id 7 with Update returning 1 gives 7, and Update
        ''' returning 0 gives 0.
        ''' </summary>
        Public Overloads Function Save(ByVal EntityObject As CLS_Sender_Info) As Integer
            Try
                If EntityObject IsNot Nothing Then
                    With EntityObject
                        If .Id = 0 Then
                            Return m_Sender_DAL.Insert(EntityObject)
                        Else
                            Return If(m_Sender_DAL.Update(EntityObject) > 0, .Id, 0)
                        End If
                    End With
                Else
                    ' This throw is caught by the Catch just below, so a null entity surfaces as
                    ' the wrapped "No se pudo guardar el registro." message.
                    Throw New Exception("La entidad a guardar está vacía")
                End If
            Catch ex As Exception
                ' Every failure is rethrown as a plain Exception. Only the original message is
                ' carried into the new text.
                Throw New Exception(String.Format("No se pudo guardar el registro. {0}", ex.Message))
            End Try
        End Function

        Public Overloads Function Save(ByVal EntityObject As CLS_Sender_Info, ByVal ConnectionString As String) As Integer
            Try
                If EntityObject IsNot Nothing Then
                    With EntityObject
                        If .Id = 0 Then
                            Return m_Sender_DAL.Insert(EntityObject, ConnectionString)
                        Else
                            Return If(m_Sender_DAL.Update(EntityObject, ConnectionString) > 0, .Id, 0)
                        End If
                    End With
                Else
                    Throw New Exception("La entidad a guardar está vacía")
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("No se pudo guardar el registro. {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Same logic as the other overloads, but it runs on the caller's transaction. Commit or
        ''' rollback stays with the caller.
        ''' </summary>
        Public Overloads Function Save(ByVal EntityObject As CLS_Sender_Info, ByVal Transact As SqlTransaction) As Integer
            Try
                If EntityObject IsNot Nothing Then
                    With EntityObject
                        If .Id = 0 Then
                            Return m_Sender_DAL.Insert(EntityObject, Transact)
                        Else
                            Return If(m_Sender_DAL.Update(EntityObject, Transact) > 0, .Id, 0)
                        End If
                    End With
                Else
                    Throw New Exception("La entidad a guardar está vacía")
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("No se pudo guardar el registro. {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Shared, so it needs no instance. It returns 0 when the "Sender" book is not found or has
        ''' an Id of zero or less, since Id keeps its default value in that case.
        ''' </summary>
        Public Shared Function GetorCreateHelpSendersCode() As Integer
            Try
                Dim book As New CLS_Book
                Dim bookInfo As CLS_BookInfo = book.GetBook("Sender")
                Dim Id As Integer
                If bookInfo IsNot Nothing AndAlso bookInfo.Id > 0 Then
                    Dim help As New CLS_HELP
                    Dim filterCode = New CLS_TabEstInfo
                    filterCode.Description = "Sender_Code"
                    ' Searches help entries by Description "Sender_Code". When several match, the
                    ' first one in the returned list wins.
                    Dim tablist = help.FindBy(filterCode)
                    If tablist IsNot Nothing AndAlso tablist.Count > 0 Then
                        Id = tablist(0).Id
                    Else
                        ' Reuses the filter object as the new entry, so its Description stays
                        ' "Sender_Code" and a later FindBy with that description can match it.
                        filterCode.Field1 = "Sender_Code"
                        filterCode.Field2 = "Sender_Name"
                        filterCode.Field3 = "Address"
                        ' Builds the code from the book Id. A book Id of 12 gives
                        ' "HELP_Sender_12".
                        filterCode.Code = String.Concat("HELP_Sender_", bookInfo.Id.ToString)
                        filterCode.Header1 = "Sender_Code"
                        filterCode.Header2 = "Sender_Name"
                        filterCode.Header3 = "Address"
                        ' Points the lookup at the book's header table, and the three Field/Header
                        ' pairs mirror the template fields built in GetTemplateFieldStruct.
                        filterCode.TableName = bookInfo.HeaderTableName
                        ' The Id returned by help.Save becomes this method's result on first
                        ' creation.
                        Id = help.Save(filterCode)
                    End If
                End If
                Return Id
            Catch ex As Exception
                Throw ex
            End Try
        End Function

#End Region

    End Class

End Namespace
