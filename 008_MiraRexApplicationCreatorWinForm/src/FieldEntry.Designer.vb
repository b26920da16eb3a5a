Partial Class FieldEntry
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                'Reset the state and clear the controls created by this class before disposing,
                'otherwise the controls are automatically disposed when disposing the collection holding them,
                'but they have still been added to some Windows infrastructure to detect their removal from the control hierarchy.
                'Therefore, they would throw InvalidOperationExceptions
                'because they cannot be removed from the control hierarchy (they are disposed already).
                '.NET bug: http://connect.microsoft.com/VisualStudio/feedback/ViewFeedback.aspx?feedbackid=374376
                ClearEntryControls()
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents CtlToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents CtlErrorProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents CtlTable As System.Windows.Forms.TableLayoutPanel

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Control Designer
    ' It can be modified using the Control Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.CtlToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.CtlErrorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.CtlTable = New System.Windows.Forms.TableLayoutPanel
        CType(Me.CtlErrorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CtlErrorProvider
        '
        Me.CtlErrorProvider.ContainerControl = Me
        '
        'CtlTable
        '
        Me.CtlTable.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CtlTable.AutoSize = True
        Me.CtlTable.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CtlTable.ColumnCount = 2
        Me.CtlTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.CtlTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CtlTable.Location = New System.Drawing.Point(0, 0)
        Me.CtlTable.Margin = New System.Windows.Forms.Padding(0)
        Me.CtlTable.Name = "CtlTable"
        Me.CtlTable.RowCount = 1
        Me.CtlTable.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.CtlTable.Size = New System.Drawing.Size(50, 0)
        Me.CtlTable.TabIndex = 0
        '
        'FieldEntry
        '
        Me.AutoScroll = True
        Me.Controls.Add(Me.CtlTable)
        Me.Name = "FieldEntry"
        Me.Size = New System.Drawing.Size(50, 50)
        CType(Me.CtlErrorProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

        Me.CtlToolTip.AutoPopDelay = 30000

    End Sub

End Class
