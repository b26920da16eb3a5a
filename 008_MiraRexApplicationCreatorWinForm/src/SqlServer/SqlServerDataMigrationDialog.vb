' Collects SQL Server connection details on the migration dialog and turns them into the source
' connection that the base dialog asks for. GetSourceConnection checks the server name, the
' database name and, for a SQL Server login, the login name. It reports the first missing value
' and focuses its field; otherwise it builds a SqlConnection using either Windows authentication
' or a user name and password. The two option Click handlers keep the login fields enabled only
' while SQL Server authentication is chosen.
Imports MiraRex.ApplicationCreator.Data

Namespace SqlServer

    Public Class SqlServerDataMigrationDialog : Inherits DataMigrationDialog

#Region "Initialization"

        Public Sub New()

            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

        End Sub

        ''' <summary>
        ''' Passes the completer to the base dialog before the designer builds the controls;
        ''' KnownSqlServerDataMigrationDialog uses this constructor.
        ''' </summary>
        Sub New(ByVal applicationCompleter As ApplicationCompleter)

            MyBase.New(applicationCompleter)

            'This call is required by the Windows Form Designer.
            InitializeComponent()

        End Sub

#End Region

#Region "Source Connection"

        ''' <summary>
        ''' Returns False without assigning sourceConnection when a field is missing, so the result
        ''' must be checked first. Server and database are checked after trimming, so "  " counts as
        ''' empty, but the login name is not trimmed, so a name made of spaces passes. The
        ''' connection string always uses the untrimmed text.
        ''' </summary>
        Protected Overrides Function GetSourceConnection(ByRef sourceConnection As System.Data.IDbConnection) As Boolean

            If Me.ctlSqlServerName.Text.Trim.Length = 0 Then
                MessageBox.Show(Me, "Bitte geben Sie den Namen des SQL Servers an.", _
                    Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.ctlSqlServerName.Focus()
                Return False
            ElseIf Me.ctlDatabaseName.Text.Trim.Length = 0 Then
                MessageBox.Show(Me, "Bitte geben Sie den Namen der Datenbank an.", _
                    Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.ctlDatabaseName.Focus()
                Return False
            ElseIf Me.optSqlServerSecurity.Checked AndAlso Me.ctlLogOnName.Text.Length = 0 Then
                MessageBox.Show(Me, "Bitte geben Sie den Anmeldenamen an.", _
                    Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.ctlLogOnName.Focus()
                Return False
            ElseIf Me.optIntegratedSecurity.Checked Then
                Dim builder As New System.Data.SqlClient.SqlConnectionStringBuilder()
                builder.DataSource = Me.ctlSqlServerName.Text
                builder.InitialCatalog = Me.ctlDatabaseName.Text
                builder.IntegratedSecurity = True
                builder.PersistSecurityInfo = False
                ' The connection is only created here, not opened.
                sourceConnection = New System.Data.SqlClient.SqlConnection(builder.ConnectionString)
                Return True
            Else
                Dim builder As New System.Data.SqlClient.SqlConnectionStringBuilder()
                builder.DataSource = Me.ctlSqlServerName.Text
                builder.InitialCatalog = Me.ctlDatabaseName.Text
                ' With PersistSecurityInfo False, ADO.NET drops the password from the connection's
                ' ConnectionString once the connection has been opened.
                builder.PersistSecurityInfo = False
                builder.UserID = Me.ctlLogOnName.Text
                builder.Password = Me.ctlLogOnPassword.Text
                sourceConnection = New System.Data.SqlClient.SqlConnection(builder.ConnectionString)
                Return True
            End If

        End Function

        Private Sub optIntegratedSecurity_Click( _
            ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles optIntegratedSecurity.Click

            Me.ctlLogOnName.Enabled = False
            Me.ctlLogOnPassword.Enabled = False

        End Sub

        Private Sub optSqlServerSecurity_Click( _
            ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles optSqlServerSecurity.Click

            Me.ctlLogOnName.Enabled = True
            Me.ctlLogOnPassword.Enabled = True
            ' Focus moves to the login name, which is the field the SQL login check in
            ' GetSourceConnection requires.
            Me.ctlLogOnName.Focus()

        End Sub

#End Region

    End Class

End Namespace
