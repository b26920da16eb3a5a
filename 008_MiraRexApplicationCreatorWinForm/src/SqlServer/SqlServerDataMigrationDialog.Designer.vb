Namespace SqlServer

    Partial Class SqlServerDataMigrationDialog
        Inherits DataMigrationDialog

        'Form overrides dispose to clean up the component list.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        Friend WithEvents FullSelectLabel2 As MiraRex.WinForms.Controls.FullSelectLabel
        Friend WithEvents FullSelectLabel1 As MiraRex.WinForms.Controls.FullSelectLabel
        Protected WithEvents ctlDatabaseName As MiraRex.WinForms.Controls.TextBoxExtended
        Protected WithEvents ctlSqlServerName As MiraRex.WinForms.Controls.TextBoxExtended
        Protected WithEvents GroupBox1 As System.Windows.Forms.GroupBox
        Friend WithEvents FullSelectLabel3 As MiraRex.WinForms.Controls.FullSelectLabel
        Protected WithEvents ctlLogOnPassword As System.Windows.Forms.TextBox
        Protected WithEvents ctlLogOnName As MiraRex.WinForms.Controls.TextBoxExtended
        Protected WithEvents optSqlServerSecurity As System.Windows.Forms.RadioButton
        Protected WithEvents optIntegratedSecurity As System.Windows.Forms.RadioButton

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SqlServerDataMigrationDialog))
            Me.FullSelectLabel2 = New MiraRex.WinForms.Controls.FullSelectLabel
            Me.FullSelectLabel1 = New MiraRex.WinForms.Controls.FullSelectLabel
            Me.ctlDatabaseName = New MiraRex.WinForms.Controls.TextBoxExtended
            Me.ctlSqlServerName = New MiraRex.WinForms.Controls.TextBoxExtended
            Me.GroupBox1 = New System.Windows.Forms.GroupBox
            Me.FullSelectLabel3 = New MiraRex.WinForms.Controls.FullSelectLabel
            Me.ctlLogOnPassword = New System.Windows.Forms.TextBox
            Me.ctlLogOnName = New MiraRex.WinForms.Controls.TextBoxExtended
            Me.optSqlServerSecurity = New System.Windows.Forms.RadioButton
            Me.optIntegratedSecurity = New System.Windows.Forms.RadioButton
            Me.cTabControl.SuspendLayout()
            Me.cTabSettings.SuspendLayout()
            Me.GroupBox1.SuspendLayout()
            Me.SuspendLayout()
            '
            'cButtonOk
            '
            Me.cButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.cButtonOk.Location = New System.Drawing.Point(566, 16)
            Me.cButtonOk.TabIndex = 5
            '
            'cLabelDestinationTableNameLabel
            '
            Me.cLabelDestinationTableNameLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.cLabelDestinationTableNameLabel.Location = New System.Drawing.Point(16, 294)
            Me.cLabelDestinationTableNameLabel.TabIndex = 1
            '
            'cLabelRowCountLabel
            '
            Me.cLabelRowCountLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.cLabelRowCountLabel.Location = New System.Drawing.Point(16, 334)
            '
            'cLabelDestinationTableName
            '
            Me.cLabelDestinationTableName.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.cLabelDestinationTableName.Location = New System.Drawing.Point(136, 294)
            Me.cLabelDestinationTableName.Size = New System.Drawing.Size(518, 23)
            Me.cLabelDestinationTableName.TabIndex = 2
            '
            'cLabelRowCount
            '
            Me.cLabelRowCount.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.cLabelRowCount.Location = New System.Drawing.Point(136, 334)
            Me.cLabelRowCount.Size = New System.Drawing.Size(518, 23)
            Me.cLabelRowCount.TabIndex = 4
            '
            'cButtonCancel
            '
            Me.cButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.cButtonCancel.Location = New System.Drawing.Point(566, 56)
            '
            'cTabControl
            '
            Me.cTabControl.Size = New System.Drawing.Size(534, 262)
            Me.cTabControl.TabIndex = 0
            '
            'cTabSettings
            '
            Me.cTabSettings.Controls.Add(Me.FullSelectLabel2)
            Me.cTabSettings.Controls.Add(Me.FullSelectLabel1)
            Me.cTabSettings.Controls.Add(Me.ctlDatabaseName)
            Me.cTabSettings.Controls.Add(Me.ctlSqlServerName)
            Me.cTabSettings.Controls.Add(Me.GroupBox1)
            Me.cTabSettings.Size = New System.Drawing.Size(526, 233)
            '
            'cImageList
            '
            Me.cImageList.ImageStream = CType(resources.GetObject("cImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
            Me.cImageList.Images.SetKeyName(0, "")
            Me.cImageList.Images.SetKeyName(1, "")
            Me.cImageList.Images.SetKeyName(2, "")
            Me.cImageList.Images.SetKeyName(3, "")
            Me.cImageList.Images.SetKeyName(4, "")
            '
            'FullSelectLabel2
            '
            Me.FullSelectLabel2.FilledWithPoints = False
            Me.FullSelectLabel2.Location = New System.Drawing.Point(16, 48)
            Me.FullSelectLabel2.Name = "FullSelectLabel2"
            Me.FullSelectLabel2.Size = New System.Drawing.Size(176, 23)
            Me.FullSelectLabel2.TabIndex = 2
            Me.FullSelectLabel2.Text = "Name der &Quelldatenbank:"
            '
            'FullSelectLabel1
            '
            Me.FullSelectLabel1.FilledWithPoints = False
            Me.FullSelectLabel1.Location = New System.Drawing.Point(16, 16)
            Me.FullSelectLabel1.Name = "FullSelectLabel1"
            Me.FullSelectLabel1.Size = New System.Drawing.Size(176, 23)
            Me.FullSelectLabel1.TabIndex = 0
            Me.FullSelectLabel1.Text = "&Name des SQL Servers:"
            '
            'ctlDatabaseName
            '
            Me.ctlDatabaseName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.ctlDatabaseName.Location = New System.Drawing.Point(200, 48)
            Me.ctlDatabaseName.Name = "ctlDatabaseName"
            Me.ctlDatabaseName.Size = New System.Drawing.Size(312, 22)
            Me.ctlDatabaseName.TabIndex = 3
            '
            'ctlSqlServerName
            '
            Me.ctlSqlServerName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.ctlSqlServerName.Location = New System.Drawing.Point(200, 16)
            Me.ctlSqlServerName.Name = "ctlSqlServerName"
            Me.ctlSqlServerName.Size = New System.Drawing.Size(312, 22)
            Me.ctlSqlServerName.TabIndex = 1
            '
            'GroupBox1
            '
            Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.GroupBox1.Controls.Add(Me.FullSelectLabel3)
            Me.GroupBox1.Controls.Add(Me.ctlLogOnPassword)
            Me.GroupBox1.Controls.Add(Me.ctlLogOnName)
            Me.GroupBox1.Controls.Add(Me.optSqlServerSecurity)
            Me.GroupBox1.Controls.Add(Me.optIntegratedSecurity)
            Me.GroupBox1.Location = New System.Drawing.Point(16, 88)
            Me.GroupBox1.Name = "GroupBox1"
            Me.GroupBox1.Size = New System.Drawing.Size(496, 128)
            Me.GroupBox1.TabIndex = 4
            Me.GroupBox1.TabStop = False
            Me.GroupBox1.Text = "Anmeldung"
            '
            'FullSelectLabel3
            '
            Me.FullSelectLabel3.FilledWithPoints = False
            Me.FullSelectLabel3.Location = New System.Drawing.Point(32, 88)
            Me.FullSelectLabel3.Name = "FullSelectLabel3"
            Me.FullSelectLabel3.Size = New System.Drawing.Size(144, 23)
            Me.FullSelectLabel3.TabIndex = 3
            Me.FullSelectLabel3.Text = "&Kennwort:"
            '
            'ctlLogOnPassword
            '
            Me.ctlLogOnPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.ctlLogOnPassword.Enabled = False
            Me.ctlLogOnPassword.Location = New System.Drawing.Point(184, 88)
            Me.ctlLogOnPassword.Name = "ctlLogOnPassword"
            Me.ctlLogOnPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
            Me.ctlLogOnPassword.Size = New System.Drawing.Size(296, 22)
            Me.ctlLogOnPassword.TabIndex = 4
            '
            'ctlLogOnName
            '
            Me.ctlLogOnName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.ctlLogOnName.Enabled = False
            Me.ctlLogOnName.Location = New System.Drawing.Point(184, 56)
            Me.ctlLogOnName.Name = "ctlLogOnName"
            Me.ctlLogOnName.Size = New System.Drawing.Size(296, 22)
            Me.ctlLogOnName.TabIndex = 2
            '
            'optSqlServerSecurity
            '
            Me.optSqlServerSecurity.Location = New System.Drawing.Point(16, 56)
            Me.optSqlServerSecurity.Name = "optSqlServerSecurity"
            Me.optSqlServerSecurity.Size = New System.Drawing.Size(160, 24)
            Me.optSqlServerSecurity.TabIndex = 1
            Me.optSqlServerSecurity.Text = "&mit diesem Namen:"
            '
            'optIntegratedSecurity
            '
            Me.optIntegratedSecurity.Checked = True
            Me.optIntegratedSecurity.Location = New System.Drawing.Point(16, 24)
            Me.optIntegratedSecurity.Name = "optIntegratedSecurity"
            Me.optIntegratedSecurity.Size = New System.Drawing.Size(160, 24)
            Me.optIntegratedSecurity.TabIndex = 0
            Me.optIntegratedSecurity.TabStop = True
            Me.optIntegratedSecurity.Text = "&Windows-integriert"
            '
            'SqlServerDataMigrationDialog
            '
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
            Me.ClientSize = New System.Drawing.Size(672, 376)
            Me.Name = "SqlServerDataMigrationDialog"
            Me.Text = "SQL Server-Datenübernahme"
            Me.cTabControl.ResumeLayout(False)
            Me.cTabSettings.ResumeLayout(False)
            Me.cTabSettings.PerformLayout()
            Me.GroupBox1.ResumeLayout(False)
            Me.GroupBox1.PerformLayout()
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
