Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL

Namespace CRM.DataLayer

    ''' <summary>
    ''' The statements of the CRM base reports over the companies, contacts and activities tables.
    ''' Each report's questions filter its result on the column their FilterName names (initials,
    ''' companyiId, corebusiness).
    ''' </summary>
    Public Class CLS_BasicReportsDAL

        ''' <summary>
        ''' Builds the CRM report SQL as plain strings: a shared SELECT over activities and one over
        ''' companies, each completed by a WHERE or ORDER BY suffix. The aliases initials,
        ''' companyiId and corebusiness expose the columns that filters use. The
        ''' companies-and-contacts report reads a view, so GetCompanyContactsViewScript must have
        ''' run on the database before that report is used.
        ''' </summary>
        Public Const CompanyContactsViewName As String = "CRM_EMPRESAS_CONTACTOS"

        ''' <summary>
        ''' The prefix ends with a space so the suffixes append directly. INNER JOIN drops
        ''' activities whose company row is missing, while LEFT JOIN keeps activities without a
        ''' contact, with Contacto NULL.
        ''' </summary>
        Private Const ActivitiesScript As String = "SELECT a.Id, a.Fecha, a.Descripcion, e.Nombre AS Empresa, c.Nombre AS Contacto, a.Iniciales AS initials, a.IdEmpresa AS companyiId " &
            "FROM CRM_ACTIVIDADES a INNER JOIN CRM_EMPRESAS e ON e.Id = a.IdEmpresa LEFT JOIN CRM_CONTACTOS c ON c.Id = a.IdContacto "

        ''' <summary>
        ''' LEFT JOIN keeps companies whose Giro has no CRM_GIROS row; their Giro column comes back
        ''' NULL.
        ''' </summary>
        Private Const CompaniesScript As String = "SELECT e.Id, e.Nombre, g.Descripcion AS Giro, e.Giro AS corebusiness, e.Iniciales AS initials " &
            "FROM CRM_EMPRESAS e LEFT JOIN CRM_GIROS g ON g.Clave = e.Giro "

        Public Shared Function GetPendingActivitiesReportScript() As String
            ' Terminada = 0 selects pending activities and 1 completed ones; the three activity
            ' reports differ only in this flag and their sort order.
            Return ActivitiesScript & "WHERE a.Terminada = 0 ORDER BY a.Fecha"
        End Function

        Public Shared Function GetCompletedActivitiesReportScript() As String
            Return ActivitiesScript & "WHERE a.Terminada = 1 ORDER BY a.Fecha"
        End Function

        Public Shared Function GetPendingsByExecutivesReportScript() As String
            Return ActivitiesScript & "WHERE a.Terminada = 0 ORDER BY a.Iniciales, a.Fecha"
        End Function

        Public Shared Function GetCompaniesAndContactsReportScript() As String
            Return "SELECT * FROM " & CompanyContactsViewName & " ORDER BY Empresa, Contacto"
        End Function

        Public Shared Function GetAllCompaniesReportScript() As String
            Return CompaniesScript & "ORDER BY e.Nombre"
        End Function

        Public Shared Function GetCompaniesByExecutivesReportScript() As String
            Return CompaniesScript & "ORDER BY e.Iniciales, e.Nombre"
        End Function

        Public Shared Function GetCompaniesByCoreBusinessReportScript() As String
            ' Companies without a business line have a NULL Descripcion, and SQL Server sorts
            ' NULLs first in ascending order.
            Return CompaniesScript & "ORDER BY g.Descripcion, e.Nombre"
        End Function

        ''' <summary>Creates the companies-and-contacts view when it is missing; returns 1 when it was created, else 0.</summary>
        Public Shared Function GetCompanyContactsViewScript() As Integer
            ' This takes the global system connection string, not a parameter.
            ' INFORMATION_SCHEMA.TABLES lists views too, so an existing view returns 0 and
            ' repeated calls leave it unchanged.
            Dim connection As String = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            If SQLDisconectedSchema.TableExists(CompanyContactsViewName, connection) Then Return 0
            SQLDisconectedSchema.ExecuteNonQuery("CREATE VIEW " & CompanyContactsViewName & " AS SELECT e.Id AS IdEmpresa, e.Nombre AS Empresa, c.Id AS IdContacto, c.Nombre AS Contacto, " &
                                                 "c.Puesto, c.Telefono, c.Email FROM CRM_EMPRESAS e LEFT JOIN CRM_CONTACTOS c ON c.IdEmpresa = e.Id", connection)
            Return 1
        End Function

    End Class

End Namespace
