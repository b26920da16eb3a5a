' Opens the SQL Server migration dialog with the server, database and credentials fixed by the
' caller rather than typed by the user. Each constructor validates the values and stores them. The
' Load handler then copies them into the inherited input controls and locks every one of them, so
' the inherited GetSourceConnection builds its connection from exactly these values.
Imports MiraRex.ApplicationCreator.Data

Namespace SqlServer

    Public Class KnownSqlServerDataMigrationDialog : Inherits SqlServerDataMigrationDialog

        ''' <summary>
        ''' Each of these is set once by a constructor and read only in the Load handler; the
        ''' integrated-security flag decides which option is checked there.
        ''' </summary>
        Private myServerName As String
        Private myDatabaseName As String
        Private myIntegratedSecurity As Boolean
        Private myLoginName As String
        Private myLoginPassword As String

#Region "Initialization"

        ''' <summary>
        ''' This constructor is for integrated (Windows) security: the login name and password are
        ''' stored as empty strings, so the Load handler writes empty text into the locked login
        ''' fields.
        ''' </summary>
        Public Sub New( _
            ByVal applicationCompleter As ApplicationCompleter, _
            ByVal serverName As String, _
            ByVal databaseName As String)

            MyBase.New(applicationCompleter)

            ' An empty string is rejected just like Nothing, and both are reported as
            ' ArgumentNullException; these checks run after the base constructor, so the form is
            ' already built when they throw.
            If String.IsNullOrEmpty(serverName) Then Throw New ArgumentNullException("serverName")
            If String.IsNullOrEmpty(databaseName) Then Throw New ArgumentNullException("databaseName")
            Me.myServerName = serverName
            Me.myDatabaseName = databaseName
            Me.myIntegratedSecurity = True
            Me.myLoginName = String.Empty
            Me.myLoginPassword = String.Empty

        End Sub

        ''' <summary>
        ''' This constructor is for a SQL Server login: all four strings must be non-empty, so an
        ''' account with a blank password cannot be passed here.
        ''' </summary>
        Public Sub New( _
            ByVal applicationCompleter As ApplicationCompleter, _
            ByVal serverName As String, _
            ByVal databaseName As String, _
            ByVal logOnName As String, _
            ByVal logOnPassword As String)

            MyBase.New(applicationCompleter)

            If String.IsNullOrEmpty(serverName) Then Throw New ArgumentNullException("serverName")
            If String.IsNullOrEmpty(databaseName) Then Throw New ArgumentNullException("databaseName")
            If String.IsNullOrEmpty(logOnName) Then Throw New ArgumentNullException("logOnName")
            If String.IsNullOrEmpty(logOnPassword) Then Throw New ArgumentNullException("logOnPassword")
            Me.myServerName = serverName
            Me.myDatabaseName = databaseName
            Me.myIntegratedSecurity = False
            Me.myLoginName = logOnName
            Me.myLoginPassword = logOnPassword

        End Sub

        Private Sub KnownSqlServerDataMigrationDialog_Load( _
            ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles Me.Load

            ' Disabling both option buttons as well means their Click handlers cannot fire and
            ' re-enable the login fields.
            Me.ctlSqlServerName.Enabled = False
            Me.ctlDatabaseName.Enabled = False
            Me.ctlLogOnName.Enabled = False
            Me.ctlLogOnPassword.Enabled = False
            Me.optIntegratedSecurity.Enabled = False
            Me.optSqlServerSecurity.Enabled = False
            Me.ctlSqlServerName.Text = Me.myServerName
            Me.ctlDatabaseName.Text = Me.myDatabaseName
            Me.ctlLogOnName.Text = Me.myLoginName
            Me.ctlLogOnPassword.Text = Me.myLoginPassword
            ' Only the SQL Server option is set explicitly; for integrated security, the option
            ' state is left as the form starts with it.
            If Not Me.myIntegratedSecurity Then Me.optSqlServerSecurity.Checked = True

        End Sub

#End Region

    End Class

End Namespace
