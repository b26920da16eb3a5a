Imports MiraRex.WinForms.Controls

Partial Public Class MembershipTableEditor
    Inherits TableEditorBase

    'VS-Designer
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Microsoft Windows Form-Designer.
    'Verwenden Sie die Methode "InitializeComponent", um diese zu ändern.
    '  Objekt mit Code-Editor ändern.

#Region "Vom Windows Form-Designer generierter Code"

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    ''' <remarks></remarks>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cMainPanel = New System.Windows.Forms.Panel()
        Me.cListMembers = New MiraRex.ApplicationCreator.WinForms.MemberListBox()
        Me.cButtonRemove = New System.Windows.Forms.Button()
        Me.cButtonAdd = New System.Windows.Forms.Button()
        Me.cListNonmembers = New MiraRex.ApplicationCreator.WinForms.MemberListBox()
        Me.cMainPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'cMainPanel
        '
        Me.cMainPanel.Controls.Add(Me.cListMembers)
        Me.cMainPanel.Controls.Add(Me.cButtonRemove)
        Me.cMainPanel.Controls.Add(Me.cButtonAdd)
        Me.cMainPanel.Controls.Add(Me.cListNonmembers)
        Me.cMainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cMainPanel.Location = New System.Drawing.Point(0, 0)
        Me.cMainPanel.Name = "cMainPanel"
        Me.cMainPanel.Size = New System.Drawing.Size(424, 184)
        Me.cMainPanel.TabIndex = 0
        '
        'cListMembers
        '
        Me.cListMembers.DataSource = Nothing
        Me.cListMembers.Location = New System.Drawing.Point(272, 8)
        Me.cListMembers.Name = "cListMembers"
        Me.cListMembers.SelectedIndex = -1
        Me.cListMembers.Size = New System.Drawing.Size(144, 168)
        Me.cListMembers.TabIndex = 3
        '
        'cButtonRemove
        '
        Me.cButtonRemove.Enabled = False
        Me.cButtonRemove.Location = New System.Drawing.Point(152, 104)
        Me.cButtonRemove.Name = "cButtonRemove"
        Me.cButtonRemove.Size = New System.Drawing.Size(104, 32)
        Me.cButtonRemove.TabIndex = 2
        Me.cButtonRemove.Text = "< entfernen"
        '
        'cButtonAdd
        '
        Me.cButtonAdd.Enabled = False
        Me.cButtonAdd.Location = New System.Drawing.Point(152, 64)
        Me.cButtonAdd.Name = "cButtonAdd"
        Me.cButtonAdd.Size = New System.Drawing.Size(104, 32)
        Me.cButtonAdd.TabIndex = 1
        Me.cButtonAdd.Text = "hinzufügen >"
        '
        'cListNonmembers
        '
        Me.cListNonmembers.DataSource = Nothing
        Me.cListNonmembers.Location = New System.Drawing.Point(8, 8)
        Me.cListNonmembers.Name = "cListNonmembers"
        Me.cListNonmembers.SelectedIndex = -1
        Me.cListNonmembers.Size = New System.Drawing.Size(144, 168)
        Me.cListNonmembers.TabIndex = 0
        '
        'MembershipEditor
        '
        Me.Controls.Add(Me.cMainPanel)
        Me.Name = "MembershipEditor"
        Me.Size = New System.Drawing.Size(424, 184)
        Me.cMainPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
