Imports MiraRex.Utilities
Imports MiraRex.Utilities.Collections
Imports MiraRex.ApplicationCreator.SqlServer
Imports MiraRex.Utilities.DirectoryServices

Namespace FieldTypes

  Partial Public Class SystemUserNameField
    Inherits StringField

    ''' <summary>
    ''' Only UserFilledNullable makes the column nullable. Every other usage is NOT NULL.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal usage As FieldUsage)

      MyBase.New(name, (usage = FieldUsage.UserFilledNullable), 1, 128)

      ' The usage is stored after the base call, and IsServerDetermined, GetSqlServerFieldScript
      ' and GetValueErrorMessage all read it later.
      myUsage = usage
      MyBase.FriendlyName = DefaultFriendlyName
      ' Every constructor sets this, so searches on user names match anywhere in the value by
      ' default.
      Me.SearchMiddleByDefault = True
    End Sub

    ''' <summary>
    ''' Behaves like the named constructor, but uses the fixed column name "SystemUserName".
    ''' </summary>
    Public Sub New(ByVal usage As FieldUsage)

      MyBase.New("SystemUserName", (usage = FieldUsage.UserFilledNullable), 1, 128)

      myUsage = usage
      MyBase.FriendlyName = DefaultFriendlyName
      Me.SearchMiddleByDefault = True
    End Sub

    ''' <summary>
    ''' With no arguments, the field is user-filled and NOT NULL.
    ''' </summary>
    Public Sub New()

      MyBase.New("SystemUserName", False, 1, 128)

      myUsage = FieldUsage.UserFilledNotNullable
      MyBase.FriendlyName = DefaultFriendlyName
      Me.SearchMiddleByDefault = True
    End Sub



    Public ReadOnly Property Usage() As FieldUsage

      Get
        Return (myUsage)
      End Get
    End Property


    ''' <summary>
    ''' Only ServerFilledNotNullable is server-determined. There, DEFAULT(SYSTEM_USER) supplies the
    ''' value.
    ''' </summary>
    Public Overrides ReadOnly Property IsServerDetermined() As Boolean

      Get
        Return (myUsage = FieldUsage.ServerFilledNotNullable)
      End Get
    End Property


#Region "GetSqlServerFieldScript"

    Public Overrides Function GetSqlServerFieldScript(ByVal fieldNameFillLength As Integer) As String

      Dim result As String


      ' The base column script comes first. Only ServerFilledNotNullable appends a named default
      ' constraint, whose name comes from SqlScriptCreator.GetDefaultConstraintName.
      result = MyBase.GetSqlServerFieldScript(fieldNameFillLength)

      ' On insert without this column, SQL Server fills in the login name from SYSTEM_USER.
      If (Me.Usage = FieldUsage.ServerFilledNotNullable) Then result &= String.Format(" CONSTRAINT {0} DEFAULT(SYSTEM_USER)", SqlScriptCreator.GetDefaultConstraintName(Me))

      Return (result)
    End Function

#End Region

#Region "Default value"

      ''' <summary>
      ''' The name is cached in the shared myCurrentUserName for all instances. Only while the cache
      ''' is Nothing or empty does it initialize My.User with the Windows user and read the identity
      ''' name of the thread principal. An empty result is therefore looked up again on the next
      ''' call.
      ''' </summary>
      Public Shared Function GetCurrentUserName() As String

      If (String.IsNullOrEmpty(myCurrentUserName)) Then
          My.User.InitializeWithWindowsUser()
          myCurrentUserName = System.Threading.Thread.CurrentPrincipal.Identity.Name
      End If

      Return (myCurrentUserName)
    End Function

#End Region

    ''' <summary>
    ''' Any usage other than ServerFilledNotNullable, or any non-DBNull value, goes to the base
    ''' check. For example, DBNull in a UserFilledNotNullable field gets the base error.
    ''' </summary>
    Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String

      ' A server-filled field accepts DBNull because the column default supplies the value.
      If ((Me.myUsage = FieldUsage.ServerFilledNotNullable) AndAlso (Convert.IsDBNull(value))) Then
        Return (String.Empty)
      Else
        Return (MyBase.GetValueErrorMessage(value))
      End If
    End Function


    Public Overrides Function DataGateGetFieldPropertyXmlCommentText(ByVal namedObjectToUse As INamedObject) As String

      ' Appends the usage name to the base text, for example " Usage is ServerFilledNotNullable."
      Return (MyBase.DataGateGetFieldPropertyXmlCommentText(namedObjectToUse) & " Usage is " & Me.Usage.ToString() & ".")
    End Function

  End Class

End Namespace
