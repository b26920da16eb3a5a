Partial Public Class TimeEstimatingProgressBar
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents CCurrentAction As System.Windows.Forms.Label
    Friend WithEvents CProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents CRemainingTime As System.Windows.Forms.Label
    Friend WithEvents CFinishTime As System.Windows.Forms.Label
    Friend WithEvents CElapsedTime As System.Windows.Forms.Label
    Friend WithEvents CElapsedTimeTimer As System.Windows.Forms.Timer
    Friend WithEvents CDelayedTextTimer As System.Timers.Timer

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.CCurrentAction = New System.Windows.Forms.Label()
        Me.CProgressBar = New System.Windows.Forms.ProgressBar()
        Me.CRemainingTime = New System.Windows.Forms.Label()
        Me.CFinishTime = New System.Windows.Forms.Label()
        Me.CDelayedTextTimer = New System.Timers.Timer()
        Me.CElapsedTime = New System.Windows.Forms.Label()
        Me.CElapsedTimeTimer = New System.Windows.Forms.Timer(Me.components)
        CType(Me.CDelayedTextTimer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CCurrentAction
        '
        Me.CCurrentAction.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CCurrentAction.Location = New System.Drawing.Point(0, 0)
        Me.CCurrentAction.Name = "CCurrentAction"
        Me.CCurrentAction.Size = New System.Drawing.Size(328, 23)
        Me.CCurrentAction.TabIndex = 0
        '
        'CProgressBar
        '
        Me.CProgressBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CProgressBar.Location = New System.Drawing.Point(0, 32)
        Me.CProgressBar.Name = "CProgressBar"
        Me.CProgressBar.Size = New System.Drawing.Size(436, 23)
        Me.CProgressBar.TabIndex = 1
        '
        'CRemainingTime
        '
        Me.CRemainingTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CRemainingTime.Location = New System.Drawing.Point(0, 64)
        Me.CRemainingTime.Name = "CRemainingTime"
        Me.CRemainingTime.Size = New System.Drawing.Size(436, 23)
        Me.CRemainingTime.TabIndex = 2
        '
        'CFinishTime
        '
        Me.CFinishTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CFinishTime.Location = New System.Drawing.Point(0, 80)
        Me.CFinishTime.Name = "CFinishTime"
        Me.CFinishTime.Size = New System.Drawing.Size(436, 23)
        Me.CFinishTime.TabIndex = 3
        '
        'CDelayedTextTimer
        '
        Me.CDelayedTextTimer.Enabled = True
        Me.CDelayedTextTimer.Interval = 1000
        Me.CDelayedTextTimer.SynchronizingObject = Me
        '
        'CElapsedTime
        '
        Me.CElapsedTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CElapsedTime.Location = New System.Drawing.Point(344, 0)
        Me.CElapsedTime.Name = "CElapsedTime"
        Me.CElapsedTime.Size = New System.Drawing.Size(92, 23)
        Me.CElapsedTime.TabIndex = 4
        Me.CElapsedTime.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CElapsedTimeTimer
        '
        Me.CElapsedTimeTimer.Enabled = True
        '
        'TimeEstimatingProgressBar
        '
        Me.Controls.Add(Me.CElapsedTime)
        Me.Controls.Add(Me.CFinishTime)
        Me.Controls.Add(Me.CRemainingTime)
        Me.Controls.Add(Me.CProgressBar)
        Me.Controls.Add(Me.CCurrentAction)
        Me.Name = "TimeEstimatingProgressBar"
        Me.Size = New System.Drawing.Size(440, 112)
        CType(Me.CDelayedTextTimer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
