Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.BusinessLayer

    ''' <summary>
    ''' The books each add-on assembly installed (table AppExtAssemblyBookConfig), with the
    ''' identification code and documentation it declared for each.
    ''' </summary>
    Public Class CLS_AppExtAssemblyBookConfig

        ''' <summary>
        ''' Stays Nothing until it is set; the property then falls back to the system connection
        ''' string.
        ''' </summary>
        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                ' The fallback is read on each access, so a change to the global setting reaches
                ' instances that were never given their own string.
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                ' Setting Nothing restores the fallback; an empty string does not, because If()
                ' tests only for Nothing.
                mConnectionString = value
            End Set
        End Property

        ''' <summary>Records the book for the assembly, or rewrites its code and documentation when it is recorded already.</summary>
        Public Shared Sub RegisterBookStruct(ByVal AssemblyName As String, ByVal BookId As Integer, ByVal Book As CLS_BookStructure)
            Try
                ' A throwaway instance supplies the default connection string, since a Shared
                ' method has no instance string of its own.
                Dim connection As String = New CLS_AppExtAssemblyBookConfig().ConnectionString
                ' A function rather than an array: each statement gets new SqlParameter objects,
                ' because a parameter already held by one command's collection cannot be added to
                ' another. A Nothing Book fails here inside the Try.
                Dim values = Function() {New SqlParameter("@AssemblyName", AssemblyName), New SqlParameter("@BookId", BookId),
                                         New SqlParameter("@IdentificationCode", Book.IdentificationCode), New SqlParameter("@BookDocumentation", Book.BookDocumentation)}
                ' Update first. Example: if assembly A already has book 7, the UPDATE returns 1
                ' and no insert runs; for a new book 8 it returns 0, so the row is inserted.
                If SqlHelper.ExecuteNonQuery("UPDATE AppExtAssemblyBookConfig SET IdentificationCode = @IdentificationCode, BookDocumentation = @BookDocumentation " &
                                             "WHERE AssemblyName = @AssemblyName AND BookId = @BookId", connection, values()) = 0 Then
                    ' Runs only when no row matched, so (AssemblyName, BookId) ends up with one
                    ' record carrying the new code and documentation.
                    SqlHelper.ExecuteNonQuery("INSERT INTO AppExtAssemblyBookConfig (AssemblyName, BookId, IdentificationCode, BookDocumentation) " &
                                              "VALUES (@AssemblyName, @BookId, @IdentificationCode, @BookDocumentation)", connection, values())
                End If
            Catch ex As Exception
                ' The message names the book and the assembly, but the new exception does not keep
                ' the original as InnerException.
                Dim msg As String = String.Format("Error al registrar el libro {0} del ensamblado {1}: {2}", BookId, AssemblyName, ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Sub

        ''' <summary>Removes every book record of the assembly; the books themselves stay.</summary>
        Public Sub DeleteAssemblyInformation(ByVal AssemblyName As String)
            Try
                ' Matches on AssemblyName only, so every book record of that assembly goes in one
                ' statement; deleting no rows is not an error.
                SqlHelper.ExecuteNonQuery("DELETE FROM AppExtAssemblyBookConfig WHERE AssemblyName = @AssemblyName", ConnectionString, New SqlParameter("@AssemblyName", AssemblyName))
            Catch ex As Exception
                Dim msg As String = String.Format("Error al eliminar la información del ensamblado {0}: {1}", AssemblyName, ex.Message)
                Console.WriteLine(msg)
                ' As in RegisterBookStruct, the caller gets a plain Exception carrying only the
                ' composed message.
                Throw New Exception(msg)
            End Try
        End Sub

    End Class

End Namespace
