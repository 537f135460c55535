Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.BusinessLayer

    ''' <summary>
    ''' A book template: its record (table TEMPLATES) and its fields, kept in the template-field
    ''' tables under the template's Id.
    ''' </summary>
    Public Class CLS_Template

        Private Const TableName As String = "TEMPLATES"

        Private mConnectionString As String

        Public Property Id As Integer
        Public Property Description As String
        Public Property Version As String
        Public Property TemplateType As CLS_TemplateInfo.eType
        Public Property LastPassword As String
        Public Property Fields As New CLS_Template_Field_Collection

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        Public Sub New()
        End Sub

        ''' <summary>Loads the template and its fields; Id stays 0 when there is no such template.</summary>
        Public Sub New(ByVal TemplateId As Integer)
            Try
                Dim table As DataTable = SqlHelper.ExecuteDatatable("SELECT * FROM TEMPLATES WHERE Id = @Id", ConnectionString, New SqlParameter("@Id", TemplateId))
                For Each info As CLS_TemplateInfo In SQLFunctions.ToEntities(Of CLS_TemplateInfo)(table)
                    Id = info.Id
                    Description = info.Description
                    Version = info.Version
                    TemplateType = info.TemplateType
                    LastPassword = info.LastPassword
                    Fields = StoredFields()
                Next
            Catch ex As Exception
                Dim msg As String = String.Format("Error al obtener el Template {0}: {1}", TemplateId, ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Sub

        ''' <summary>The template's header fields, then its detail fields.</summary>
        Private Function StoredFields() As CLS_Template_Field_Collection
            Return CLS_Template_Field_Collection.getTemplateFields(Id, CLS_SECTION_TYPES.HEADER, ConnectionString) + CLS_Template_Field_Collection.getTemplateFields(Id, CLS_SECTION_TYPES.DETAIL, ConnectionString)
        End Function

        ''' <summary>
        ''' Writes the template (a new one when Id is 0), then each field under it: a field whose
        ''' name and section the template holds already, in the same kind of table, rewrites it;
        ''' any other is added. A field without a section goes to the header. Returns the Id.
        ''' </summary>
        Public Function Save() As Integer
            Try
                Dim info As New CLS_TemplateInfo With {.Id = Id, .Description = Description, .Version = Version, .TemplateType = TemplateType, .LastPassword = LastPassword}
                If Id > 0 Then SQLFunctions.Update(TableName, info, "Id", ConnectionString) Else Id = SQLFunctions.Insert(TableName, info, "Id", ConnectionString)
                Dim stored As CLS_Template_Field_Collection = StoredFields()
                For Each field As CLS_Template_Fields In Fields
                    If field.SectionType = ChrW(0) Then field.SectionType = CLS_SECTION_TYPES.HEADER
                    Dim same As CLS_Template_Fields = stored.GetField(field.FieldName, field.SectionType)
                    field.TemplateId = Id
                    field.Id = If(same IsNot Nothing AndAlso same.Kind = field.Kind, same.Id, 0)
                    field.Save(ConnectionString)
                Next
                Return Id
            Catch ex As Exception
                Dim msg As String = String.Format("Error al guardar el Template: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

    End Class

End Namespace
