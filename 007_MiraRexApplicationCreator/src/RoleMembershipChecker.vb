Imports System
Imports System.Collections
Imports System.Configuration
Imports System.Security.Principal
Imports System.Threading

''' <summary>
''' Basisklasse für Prüfung auf Rollenmitgliedschaft.
''' </summary>
Public MustInherit Class RoleMembershipCheckerBase

    ''' <summary>
    ''' Results are keyed by role only, not by user. A cached answer stays in use even if the
    ''' current principal changes, until Refresh is called.
    ''' </summary>
    Private cache As New Hashtable()

    ''' <summary>
    ''' Prüft, ob der aktuelle Benutzer Mitglied in der angegebenen Rolle ist.
    ''' </summary>
    ''' <param name="role">Die Rolle, deren Mitgliedschaft geprüft werden soll.</param>
    Default Public ReadOnly Property CurrentUserIsInRole(ByVal role As Role) As Boolean
        Get
            ' A Nothing role is answered False and is not cached.
            If role Is Nothing Then
                Return False
            ElseIf cache.Contains(role) Then
                Return CType(cache(role), Boolean)
            Else
                Dim result As Boolean = CheckUserInRole(role)
                cache(role) = result
                Return result
            End If
        End Get
    End Property

    Protected MustOverride Function CheckUserInRole(ByVal role As Role) As Boolean

    ''' <summary>
    ''' Hebt den Status des Caches auf, so dass alle Rollengruppen-Zuordnungen
    ''' bei der nächsten Anfrage neu ermittelt werden.
    ''' </summary>
    Public Sub Refresh()
        cache.Clear()
    End Sub
End Class


''' <summary>
''' Klasse zur Prüfung auf Mitgliedschaft eines Benutzers
''' in einer einzubindenden Active Directory-Gruppe.
''' </summary>
Public Class ActiveDirectoryRoleMembershipChecker
    Inherits RoleMembershipCheckerBase

    Protected Overrides Function CheckUserInRole(ByVal role As Role) As Boolean
        ' The setting key is built from the role name. Example: role "Admin" reads AppSettings
        ' "RoleAdminGroup".
        Dim groupName As String = ConfigurationManager.AppSettings("Role" & role.Name & "Group")
        ' The principal policy is set on the current application domain on every check, even
        ' when no group is configured.
        Thread.GetDomain().SetPrincipalPolicy(PrincipalPolicy.WindowsPrincipal)

        ' A missing or empty setting denies the role, and that False is cached like any other
        ' result.
        If groupName Is Nothing OrElse groupName.Length = 0 Then
            Return False
        Else
            My.User.InitializeWithWindowsUser()
            Return Thread.CurrentPrincipal.IsInRole(groupName)
        End If
    End Function
End Class

''' <summary>
''' Rollenprüfer, der immer "true" zurückgibt.
''' </summary>
''' <remarks>
''' Als Standard für die Verwaltung der Rollenmitgliedschafts-Prüfung in
''' Applikationen, die Teile der Sicherheitsimplementierung des Application
''' Creators verwenden, ohne gesonderte Rollen-Infrastruktur (wie z.B. Active
''' Directory-Gruppen) anzubinden. Dieser Ansatz ist auch für Demos/Webcasts
''' des Application Creators geeignet.
''' </remarks>
Public Class AlwaysTrueRoleMembershipChecker
    Inherits RoleMembershipCheckerBase

    Protected Overrides Function CheckUserInRole(ByVal role As Role) As Boolean
        ' Every role is granted, so every non-Nothing role checked through this class reads
        ' True.
        Return True
    End Function
End Class
