Imports MiraRex.WinForms.Controls

Partial Public Class FindDialog
    Inherits MiraRex.WinForms.StandardForms.PersistentAppearanceForm

    'Form überschreibt den Löschvorgang der Basisklasse und bereinigt die Komponentenliste.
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

    Protected WithEvents cPanelTop As System.Windows.Forms.Panel
    Protected WithEvents cSplitterTopBottom As System.Windows.Forms.Splitter
    Protected WithEvents cPanelBottom As System.Windows.Forms.Panel
    Protected WithEvents cPanelCriteria As System.Windows.Forms.Panel
    Protected WithEvents cButtonSearch As System.Windows.Forms.Button
    Protected WithEvents cButtonClearCriteria As System.Windows.Forms.Button
    Protected WithEvents cButtonOK As System.Windows.Forms.Button
    Protected WithEvents cButtonAddNewRow As System.Windows.Forms.Button
    Protected WithEvents cButtonCancel As System.Windows.Forms.Button
    Protected WithEvents cGridResults As FindDialog.SpecialDataGridView
    Protected WithEvents cPersistAppearanceButton As MiraRex.WinForms.Controls.PersistAppearanceButton
    Friend WithEvents cLabelCount As System.Windows.Forms.LinkLabel
    Protected WithEvents cButtonCopy As System.Windows.Forms.Button
    Protected WithEvents cButtonLoadAllRows As System.Windows.Forms.Button

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FindDialog))
        Me.cPanelTop = New System.Windows.Forms.Panel()
        Me.cButtonClearCriteria = New System.Windows.Forms.Button()
        Me.cButtonSearch = New System.Windows.Forms.Button()
        Me.cPanelCriteria = New System.Windows.Forms.Panel()
        Me.cSplitterTopBottom = New System.Windows.Forms.Splitter()
        Me.cPanelBottom = New System.Windows.Forms.Panel()
        Me.cButtonCopy = New System.Windows.Forms.Button()
        Me.cButtonLoadAllRows = New System.Windows.Forms.Button()
        Me.cLabelCount = New System.Windows.Forms.LinkLabel()
        Me.cGridResults = New FindDialog.SpecialDataGridView()
        Me.cButtonCancel = New System.Windows.Forms.Button()
        Me.cButtonAddNewRow = New System.Windows.Forms.Button()
        Me.cButtonOK = New System.Windows.Forms.Button()
        Me.cPersistAppearanceButton = New MiraRex.WinForms.Controls.PersistAppearanceButton()
        Me.cPanelTop.SuspendLayout()
        Me.cPanelBottom.SuspendLayout()
        CType(Me.cGridResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cPanelTop
        '
        Me.cPanelTop.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.cPanelTop.Controls.Add(Me.cButtonClearCriteria)
        Me.cPanelTop.Controls.Add(Me.cButtonSearch)
        Me.cPanelTop.Controls.Add(Me.cPanelCriteria)
        Me.cPanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.cPanelTop.Location = New System.Drawing.Point(0, 0)
        Me.cPanelTop.Name = "cPanelTop"
        Me.cPanelTop.Size = New System.Drawing.Size(702, 184)
        Me.cPanelTop.TabIndex = 0
        '
        'cButtonClearCriteria
        '
        Me.cButtonClearCriteria.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cButtonClearCriteria.Location = New System.Drawing.Point(594, 48)
        Me.cButtonClearCriteria.Name = "cButtonClearCriteria"
        Me.cButtonClearCriteria.Size = New System.Drawing.Size(96, 32)
        Me.cButtonClearCriteria.TabIndex = 2
        Me.cButtonClearCriteria.Text = "Neue Suche"
        '
        'cButtonSearch
        '
        Me.cButtonSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cButtonSearch.Location = New System.Drawing.Point(594, 8)
        Me.cButtonSearch.Name = "cButtonSearch"
        Me.cButtonSearch.Size = New System.Drawing.Size(96, 32)
        Me.cButtonSearch.TabIndex = 1
        Me.cButtonSearch.Text = "Suchen"
        '
        'cPanelCriteria
        '
        Me.cPanelCriteria.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cPanelCriteria.AutoScroll = True
        Me.cPanelCriteria.Location = New System.Drawing.Point(8, 8)
        Me.cPanelCriteria.Name = "cPanelCriteria"
        Me.cPanelCriteria.Size = New System.Drawing.Size(578, 164)
        Me.cPanelCriteria.TabIndex = 0
        '
        'cSplitterTopBottom
        '
        Me.cSplitterTopBottom.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.cSplitterTopBottom.Dock = System.Windows.Forms.DockStyle.Top
        Me.cSplitterTopBottom.Location = New System.Drawing.Point(0, 184)
        Me.cSplitterTopBottom.Name = "cSplitterTopBottom"
        Me.cSplitterTopBottom.Size = New System.Drawing.Size(702, 3)
        Me.cSplitterTopBottom.TabIndex = 1
        Me.cSplitterTopBottom.TabStop = False
        '
        'cPanelBottom
        '
        Me.cPanelBottom.Controls.Add(Me.cButtonCopy)
        Me.cPanelBottom.Controls.Add(Me.cButtonLoadAllRows)
        Me.cPanelBottom.Controls.Add(Me.cLabelCount)
        Me.cPanelBottom.Controls.Add(Me.cGridResults)
        Me.cPanelBottom.Controls.Add(Me.cButtonCancel)
        Me.cPanelBottom.Controls.Add(Me.cButtonAddNewRow)
        Me.cPanelBottom.Controls.Add(Me.cButtonOK)
        Me.cPanelBottom.Controls.Add(Me.cPersistAppearanceButton)
        Me.cPanelBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cPanelBottom.Location = New System.Drawing.Point(0, 187)
        Me.cPanelBottom.Name = "cPanelBottom"
        Me.cPanelBottom.Size = New System.Drawing.Size(702, 230)
        Me.cPanelBottom.TabIndex = 2
        '
        'cButtonCopy
        '
        Me.cButtonCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cButtonCopy.Enabled = False
        Me.cButtonCopy.Location = New System.Drawing.Point(314, 189)
        Me.cButtonCopy.Name = "cButtonCopy"
        Me.cButtonCopy.Size = New System.Drawing.Size(96, 32)
        Me.cButtonCopy.TabIndex = 4
        Me.cButtonCopy.Text = "Kopieren"
        '
        'cButtonLoadAllRows
        '
        Me.cButtonLoadAllRows.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cButtonLoadAllRows.Enabled = False
        Me.cButtonLoadAllRows.Location = New System.Drawing.Point(110, 189)
        Me.cButtonLoadAllRows.Name = "cButtonLoadAllRows"
        Me.cButtonLoadAllRows.Size = New System.Drawing.Size(96, 32)
        Me.cButtonLoadAllRows.TabIndex = 2
        Me.cButtonLoadAllRows.Text = "Alle"
        '
        'cLabelCount
        '
        Me.cLabelCount.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cLabelCount.Location = New System.Drawing.Point(518, 189)
        Me.cLabelCount.Name = "cLabelCount"
        Me.cLabelCount.Size = New System.Drawing.Size(158, 32)
        Me.cLabelCount.TabIndex = 5
        Me.cLabelCount.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cGridResults
        '
        Me.cGridResults.AllowUserToAddRows = False
        Me.cGridResults.AllowUserToDeleteRows = False
        Me.cGridResults.AllowUserToOrderColumns = True
        Me.cGridResults.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cGridResults.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.cGridResults.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cGridResults.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        Me.cGridResults.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
        Me.cGridResults.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.cGridResults.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.cGridResults.GridColor = System.Drawing.SystemColors.ControlLight
        Me.cGridResults.Location = New System.Drawing.Point(0, 0)
        Me.cGridResults.Name = "cGridResults"
        Me.cGridResults.ReadOnly = True
        Me.cGridResults.RowTemplate.Height = 20
        Me.cGridResults.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.cGridResults.ShowEditingIcon = False
        Me.cGridResults.Size = New System.Drawing.Size(702, 181)
        Me.cGridResults.TabIndex = 0
        Me.cGridResults.Visible = False
        '
        'cButtonCancel
        '
        Me.cButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cButtonCancel.Location = New System.Drawing.Point(416, 189)
        Me.cButtonCancel.Name = "cButtonCancel"
        Me.cButtonCancel.Size = New System.Drawing.Size(96, 32)
        Me.cButtonCancel.TabIndex = 5
        Me.cButtonCancel.Text = "Abbrechen"
        '
        'cButtonAddNewRow
        '
        Me.cButtonAddNewRow.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cButtonAddNewRow.Location = New System.Drawing.Point(212, 189)
        Me.cButtonAddNewRow.Name = "cButtonAddNewRow"
        Me.cButtonAddNewRow.Size = New System.Drawing.Size(96, 32)
        Me.cButtonAddNewRow.TabIndex = 3
        Me.cButtonAddNewRow.Text = "Neu..."
        '
        'cButtonOK
        '
        Me.cButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cButtonOK.Enabled = False
        Me.cButtonOK.Location = New System.Drawing.Point(8, 189)
        Me.cButtonOK.Name = "cButtonOK"
        Me.cButtonOK.Size = New System.Drawing.Size(96, 32)
        Me.cButtonOK.TabIndex = 1
        Me.cButtonOK.Text = "OK"
        '
        'cPersistAppearanceButton
        '
        Me.cPersistAppearanceButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cPersistAppearanceButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cPersistAppearanceButton.Location = New System.Drawing.Point(678, 205)
        Me.cPersistAppearanceButton.Name = "cPersistAppearanceButton"
        Me.cPersistAppearanceButton.Size = New System.Drawing.Size(24, 24)
        Me.cPersistAppearanceButton.TabIndex = 6
        Me.cPersistAppearanceButton.TabStop = False
        '
        'FindDialog
        '
        Me.AcceptButton = Me.cButtonSearch
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.cButtonCancel
        Me.ClientSize = New System.Drawing.Size(702, 417)
        Me.Controls.Add(Me.cPanelBottom)
        Me.Controls.Add(Me.cSplitterTopBottom)
        Me.Controls.Add(Me.cPanelTop)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(600, 444)
        Me.Name = "FindDialog"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Datensatz suchen"
        Me.cPanelTop.ResumeLayout(False)
        Me.cPanelBottom.ResumeLayout(False)
        CType(Me.cGridResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
