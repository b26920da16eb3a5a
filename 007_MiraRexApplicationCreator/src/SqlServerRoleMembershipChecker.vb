' Checks through a database query whether the user of the connection belongs to a role, optionally
' also accepting members of the sysadmin server role. Each check opens its own connection and
' command from the factory. Any exception is logged and reported as not a member.
Imports System.Data
Imports MiraRex.Utilities

''' <summary>
''' Führt Rollenzugehörigkeitstests am SQL Server durch.
''' </summary>
Public Class SqlServerRoleMembershipChecker
    Inherits RoleMembershipCheckerBase

    ''' <summary>
    ''' Supplies connections and commands; it is set once in the constructor and is never Nothing.
    ''' </summary>
    Private myDBFactory As IDBFactory

    ''' <summary>
    ''' Erzeugt einen neuen SqlServerRoleMembershipChecker.
    ''' </summary>
    ''' <param name="dbFactory">Die IDBFactory, die die Verbindung zum Server liefert.</param>
    Public Sub New(ByVal dbFactory As IDBFactory)
        If dbFactory Is Nothing Then
            Throw New ArgumentNullException("dbFactory")
        End If
        myDBFactory = dbFactory
    End Sub

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
    Protected Overrides Function CheckUserInRole(ByVal role As Role) As Boolean
        Try
            Using dbconnection As IDbConnection = myDBFactory.CreateConnection()
                Using dbcommand As IDbCommand = myDBFactory.CreateCommand
                    dbconnection.Open()
                    dbcommand.Connection = dbconnection
                    ' The CASE form always returns 1 or 0, whereas plain IS_MEMBER returns NULL
                    ' for an unknown role.
                    If role.AllowSysAdminServerRole Then
                        dbcommand.CommandText = "SELECT CASE WHEN IS_MEMBER(@RoleName) = 1 OR IS_SRVROLEMEMBER('sysadmin') = 1 THEN 1 ELSE 0 END"
                    Else
                        dbcommand.CommandText = "SELECT IS_MEMBER(@RoleName)"
                    End If
                    dbcommand.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RoleName", role.Name))
                    Dim scalarObject As Object = dbcommand.ExecuteScalar()
                    ' Any result that is not an Integer, such as DBNull from a NULL, counts as not
                    ' a member.
                    If TypeOf scalarObject Is Integer Then
                        Return DirectCast(scalarObject, Integer) = 1
                    Else
                        Return False
                    End If
                End Using
            End Using
        Catch ex As Exception
            Logging.Log(ex)
            Return False
        End Try
    End Function

End Class
