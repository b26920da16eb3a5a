Imports System.ComponentModel

Partial Class VersionUpdateProgressDialog
    Inherits MiraRex.WinForms.StandardForms.VisualStyleForm

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents CCancel As Button
    Friend WithEvents CtlBackgroundWorker As BackgroundWorker
    Friend WithEvents CTimeEstimatingProgressBar As MiraRex.WinForms.Controls.TimeEstimatingProgressBar

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(VersionUpdateProgressDialog))
        Me.CCancel = New System.Windows.Forms.Button()
        Me.CTimeEstimatingProgressBar = New MiraRex.WinForms.Controls.TimeEstimatingProgressBar()
        Me.CtlBackgroundWorker = New System.ComponentModel.BackgroundWorker()
        Me.SuspendLayout()
        '
        'CCancel
        '
        Me.CCancel.Location = New System.Drawing.Point(472, 96)
        Me.CCancel.Name = "CCancel"
        Me.CCancel.Size = New System.Drawing.Size(96, 32)
        Me.CCancel.TabIndex = 1
        Me.CCancel.Text = "Abbrechen"
        '
        'CTimeEstimatingProgressBar
        '
        Me.CTimeEstimatingProgressBar.CompletionRatio = 0!
        Me.CTimeEstimatingProgressBar.FinishedWorkItems = 0
        Me.CTimeEstimatingProgressBar.Location = New System.Drawing.Point(16, 16)
        Me.CTimeEstimatingProgressBar.Name = "CTimeEstimatingProgressBar"
        Me.CTimeEstimatingProgressBar.Size = New System.Drawing.Size(440, 112)
        Me.CTimeEstimatingProgressBar.TabIndex = 2
        Me.CTimeEstimatingProgressBar.TextDelayedDisplay = ""
        Me.CTimeEstimatingProgressBar.TotalWorkItems = 100
        '
        'CtlBackgroundWorker
        '
        Me.CtlBackgroundWorker.WorkerReportsProgress = True
        '
        'VersionUpdateProgressDialog
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(586, 146)
        Me.Controls.Add(Me.CTimeEstimatingProgressBar)
        Me.Controls.Add(Me.CCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "VersionUpdateProgressDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Datenbank wird aktualisiert"
        Me.ResumeLayout(False)

    End Sub

End Class
