' Describes a user-name text field of 1 to 128 characters whose Usage decides who fills it: the
' user, with or without allowing empty, or SQL Server itself. For ServerFilledNotNullable, the
' column script gets a DEFAULT(SYSTEM_USER) constraint, IsServerDetermined is True, and a DBNull
' value passes validation, so rows can be written without a name. GetCurrentUserName separately
' reads the current Windows identity name and caches it for all instances.
Imports System.Web.Security

Namespace FieldTypes
    Public Class SystemUserNameField
        Inherits StringField
        Public Const DefaultFriendlyName As String = "Benutzername"

        Public Enum FieldUsage
            UserFilledNotNullable
            UserFilledNullable
            ServerFilledNotNullable
        End Enum

        ''' <summary>
        ''' Shared cache for GetCurrentUserName across all instances and threads; once a non-empty
        ''' name is stored, it is never refreshed.
        ''' </summary>
        Private Shared myCurrentUserName As String = Nothing

        Private myUsage As FieldUsage

        Public Sub New(ByVal name As String, ByVal usage As FieldUsage)
            ' Only UserFilledNullable makes the field nullable; the server-filled usage and the
            ' parameterless default are NOT NULL.
            MyBase.New(name, usage = FieldUsage.UserFilledNullable, 1, 128)
            myUsage = usage
            MyBase.FriendlyName = DefaultFriendlyName

            SearchMiddleByDefault = True
        End Sub

        Public Sub New(ByVal usage As FieldUsage)
            MyBase.New("SystemUserName", usage = FieldUsage.UserFilledNullable, 1, 128)
            myUsage = usage
            MyBase.FriendlyName = DefaultFriendlyName

            SearchMiddleByDefault = True
        End Sub

        Public Sub New()
            MyBase.New("SystemUserName", False, 1, 128)
            myUsage = FieldUsage.UserFilledNotNullable
            MyBase.FriendlyName = DefaultFriendlyName

            SearchMiddleByDefault = True
        End Sub

        Public ReadOnly Property Usage() As FieldUsage
            Get
                Return myUsage
            End Get
        End Property

        Public Overrides ReadOnly Property IsServerDetermined As Boolean
            Get
                Return myUsage = FieldUsage.ServerFilledNotNullable
            End Get
        End Property

        Public Overrides Function GetSqlServerFieldScript(ByVal fieldNameFillLength As Integer) As String
            Dim result As String = MyBase.GetSqlServerFieldScript(fieldNameFillLength)
            If Usage = FieldUsage.ServerFilledNotNullable Then
                result &= String.Format(" CONSTRAINT {0} DEFAULT(SYSTEM_USER)", SqlServer.SqlScriptCreator.GetDefaultConstraintName(Me))
            End If
            Return result
        End Function

        Public Shared Function GetCurrentUserName() As String
            ' Es kann sein, dass diese Komponente nicht aus einer Web-Anwendung
            ' heraus benutzt wird.
            If String.IsNullOrEmpty(myCurrentUserName) Then
                My.User.InitializeWithWindowsUser()
                myCurrentUserName = Threading.Thread.CurrentPrincipal.Identity.Name
            End If
            Return myCurrentUserName
        End Function

        Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
            If myUsage = FieldUsage.ServerFilledNotNullable AndAlso Convert.IsDBNull(value) Then
                Return String.Empty
            Else
                Return MyBase.GetValueErrorMessage(value)
            End If
        End Function

        Public Overrides Function DataGateGetFieldPropertyXmlCommentText(ByVal namedObjectToUse As INamedObject) As String
            Return MyBase.DataGateGetFieldPropertyXmlCommentText(namedObjectToUse) & " Usage is " & [Usage].ToString() & "."
        End Function
    End Class
End Namespace
