Option Strict On
Option Explicit On
Imports MiraRex.WinForms.StandardForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdHocAnalysisQueryDesignerControl
    Inherits System.Windows.Forms.UserControl

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
                myCurrentFieldInfoConditions = Nothing

                If myNullableFieldListFont IsNot Nothing Then
                    myNullableFieldListFont.Dispose()
                End If

                If myUsedNullableFieldListFont IsNot Nothing Then
                    myUsedNullableFieldListFont.Dispose()
                End If

                If myUsedFieldListFont IsNot Nothing Then
                    myUsedFieldListFont.Dispose()
                End If

            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim CIsNullCondition1 As New MiraRex.WinForms.StandardForms.ShortcutGenerator
        Me.CSplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.COptions = New MiraRex.WinForms.Controls.ButtonMenu
        Me.CTableHierarchy = New System.Windows.Forms.TreeView
        Me.CTableIconImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.CImportantTablesOnly = New System.Windows.Forms.CheckBox
        Me.CRootTable = New System.Windows.Forms.ComboBox
        Me.CStartTableLabel = New MiraRex.WinForms.Controls.FullSelectLabel
        Me.CSplitContainer2 = New System.Windows.Forms.SplitContainer
        Me.CReferenceTableNodeJoinType = New System.Windows.Forms.ComboBox
        Me.CTableNodeConditionOperator = New System.Windows.Forms.ComboBox
        Me.CFields = New System.Windows.Forms.ListBox
        Me.CFieldsLabel = New MiraRex.WinForms.Controls.FullSelectLabel
        Me.CDetermineAtRuntime = New System.Windows.Forms.Button
        Me.CConditionRelation = New System.Windows.Forms.ComboBox
        Me.CGroupCalculation = New System.Windows.Forms.ComboBox
        Me.CConditionOperator = New System.Windows.Forms.ComboBox
        Me.CFieldInfoLabel = New MiraRex.WinForms.Controls.FullSelectLabel
        Me.CInverted = New System.Windows.Forms.CheckBox
        Me.CConditionInputFields = New MiraRex.ApplicationCreator.WinForms.FieldEntry
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.CAddCondition = New MiraRex.WinForms.Controls.ButtonMenu
        Me.CRemoveCondition = New System.Windows.Forms.Button
        Me.CConditions = New System.Windows.Forms.ListBox
        Me.CConditionsLabel = New MiraRex.WinForms.Controls.FullSelectLabel
        Me.CSortDirection = New System.Windows.Forms.ComboBox
        Me.CDisplayValue = New System.Windows.Forms.CheckBox
        Me.COptionItemSuppressDuplicates = New System.Windows.Forms.ToolStripMenuItem
        Me.COptionItemIncludeStatistics = New System.Windows.Forms.ToolStripMenuItem
        Me.COptionItemTopTen = New System.Windows.Forms.ToolStripMenuItem
        Me.COptionItemIgnoreArbitraryRestrictions = New System.Windows.Forms.ToolStripMenuItem
        Me.COptionItemResetColumnIndexes = New System.Windows.Forms.ToolStripMenuItem
        CType(Me.CSplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CSplitContainer1.Panel1.SuspendLayout()
        Me.CSplitContainer1.Panel2.SuspendLayout()
        Me.CSplitContainer1.SuspendLayout()
        CType(Me.CSplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CSplitContainer2.Panel1.SuspendLayout()
        Me.CSplitContainer2.Panel2.SuspendLayout()
        Me.CSplitContainer2.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'CSplitContainer1
        '
        Me.CSplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CSplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.CSplitContainer1.Name = "CSplitContainer1"
        '
        'CSplitContainer1.Panel1
        '
        Me.CSplitContainer1.Panel1.Controls.Add(Me.COptions)
        Me.CSplitContainer1.Panel1.Controls.Add(Me.CTableHierarchy)
        Me.CSplitContainer1.Panel1.Controls.Add(Me.CImportantTablesOnly)
        Me.CSplitContainer1.Panel1.Controls.Add(Me.CRootTable)
        Me.CSplitContainer1.Panel1.Controls.Add(Me.CStartTableLabel)
        '
        'CSplitContainer1.Panel2
        '
        Me.CSplitContainer1.Panel2.Controls.Add(Me.CSplitContainer2)
        Me.CSplitContainer1.Size = New System.Drawing.Size(720, 480)
        Me.CSplitContainer1.SplitterDistance = 230
        Me.CSplitContainer1.SplitterWidth = 12
        Me.CSplitContainer1.TabIndex = 0
        '
        'COptions
        '
        Me.COptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.COptions.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.COptions.Location = New System.Drawing.Point(6, 450)
        Me.COptions.Name = "COptions"
        Me.COptions.Size = New System.Drawing.Size(220, 27)
        Me.COptions.TabIndex = 4
        Me.COptions.Text = "Optionen"
        Me.COptions.UseVisualStyleBackColor = True
        '
        'CTableHierarchy
        '
        Me.CTableHierarchy.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CTableHierarchy.Enabled = False
        Me.CTableHierarchy.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CTableHierarchy.HideSelection = False
        Me.CTableHierarchy.ImageIndex = 0
        Me.CTableHierarchy.ImageList = Me.CTableIconImageList
        Me.CTableHierarchy.Location = New System.Drawing.Point(6, 77)
        Me.CTableHierarchy.Name = "CTableHierarchy"
        Me.CTableHierarchy.SelectedImageIndex = 0
        Me.CTableHierarchy.Size = New System.Drawing.Size(221, 364)
        Me.CTableHierarchy.TabIndex = 3
        '
        'CTableIconImageList
        '
        Me.CTableIconImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.CTableIconImageList.ImageSize = New System.Drawing.Size(16, 16)
        Me.CTableIconImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'CImportantTablesOnly
        '
        Me.CImportantTablesOnly.AutoSize = True
        Me.CImportantTablesOnly.Checked = True
        Me.CImportantTablesOnly.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CImportantTablesOnly.Location = New System.Drawing.Point(6, 50)
        Me.CImportantTablesOnly.Name = "CImportantTablesOnly"
        Me.CImportantTablesOnly.Size = New System.Drawing.Size(108, 17)
        Me.CImportantTablesOnly.TabIndex = 2
        Me.CImportantTablesOnly.Text = "nur Hauptdateien"
        Me.CImportantTablesOnly.UseVisualStyleBackColor = True
        '
        'CRootTable
        '
        Me.CRootTable.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CRootTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CRootTable.FormattingEnabled = True
        Me.CRootTable.Location = New System.Drawing.Point(6, 20)
        Me.CRootTable.Name = "CRootTable"
        Me.CRootTable.Size = New System.Drawing.Size(220, 21)
        Me.CRootTable.TabIndex = 1
        '
        'CStartTableLabel
        '
        Me.CStartTableLabel.AutoSize = True
        Me.CStartTableLabel.FilledWithPoints = False
        Me.CStartTableLabel.FixedTargetControl = Nothing
        Me.CStartTableLabel.Location = New System.Drawing.Point(3, 0)
        Me.CStartTableLabel.Name = "CStartTableLabel"
        Me.CStartTableLabel.Size = New System.Drawing.Size(55, 13)
        Me.CStartTableLabel.TabIndex = 0
        Me.CStartTableLabel.Text = "Startdatei:"
        '
        'CSplitContainer2
        '
        Me.CSplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CSplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.CSplitContainer2.Name = "CSplitContainer2"
        '
        'CSplitContainer2.Panel1
        '
        Me.CSplitContainer2.Panel1.Controls.Add(Me.CReferenceTableNodeJoinType)
        Me.CSplitContainer2.Panel1.Controls.Add(Me.CTableNodeConditionOperator)
        Me.CSplitContainer2.Panel1.Controls.Add(Me.CFields)
        Me.CSplitContainer2.Panel1.Controls.Add(Me.CFieldsLabel)
        '
        'CSplitContainer2.Panel2
        '
        Me.CSplitContainer2.Panel2.AutoScroll = True
        Me.CSplitContainer2.Panel2.Controls.Add(Me.CDetermineAtRuntime)
        Me.CSplitContainer2.Panel2.Controls.Add(Me.CConditionRelation)
        Me.CSplitContainer2.Panel2.Controls.Add(Me.CGroupCalculation)
        Me.CSplitContainer2.Panel2.Controls.Add(Me.CConditionOperator)
        Me.CSplitContainer2.Panel2.Controls.Add(Me.CFieldInfoLabel)
        Me.CSplitContainer2.Panel2.Controls.Add(Me.CInverted)
        Me.CSplitContainer2.Panel2.Controls.Add(Me.CConditionInputFields)
        Me.CSplitContainer2.Panel2.Controls.Add(Me.TableLayoutPanel1)
        Me.CSplitContainer2.Panel2.Controls.Add(Me.CConditions)
        Me.CSplitContainer2.Panel2.Controls.Add(Me.CConditionsLabel)
        Me.CSplitContainer2.Panel2.Controls.Add(Me.CSortDirection)
        Me.CSplitContainer2.Panel2.Controls.Add(Me.CDisplayValue)
        Me.CSplitContainer2.Size = New System.Drawing.Size(478, 480)
        Me.CSplitContainer2.SplitterDistance = 231
        Me.CSplitContainer2.SplitterWidth = 12
        Me.CSplitContainer2.TabIndex = 0
        '
        'CReferenceTableNodeJoinType
        '
        Me.CReferenceTableNodeJoinType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CReferenceTableNodeJoinType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CReferenceTableNodeJoinType.FormattingEnabled = True
        Me.CReferenceTableNodeJoinType.Items.AddRange(New Object() {"fest verknüpft", "lose verknüpft, Felder ggf. leer ausgeben", "soll nur existieren (keine Felder ausgeben)", "soll nicht existieren (keine Felder ausgeben)"})
        Me.CReferenceTableNodeJoinType.Location = New System.Drawing.Point(3, 421)
        Me.CReferenceTableNodeJoinType.Name = "CReferenceTableNodeJoinType"
        Me.CReferenceTableNodeJoinType.Size = New System.Drawing.Size(225, 21)
        Me.CReferenceTableNodeJoinType.TabIndex = 2
        '
        'CTableNodeConditionOperator
        '
        Me.CTableNodeConditionOperator.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CTableNodeConditionOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CTableNodeConditionOperator.FormattingEnabled = True
        Me.CTableNodeConditionOperator.Items.AddRange(New Object() {"alle Feldbedingungen erfüllen (""und"")", "eine Feldbedingung erfüllen (""oder"")"})
        Me.CTableNodeConditionOperator.Location = New System.Drawing.Point(3, 451)
        Me.CTableNodeConditionOperator.Name = "CTableNodeConditionOperator"
        Me.CTableNodeConditionOperator.Size = New System.Drawing.Size(227, 21)
        Me.CTableNodeConditionOperator.TabIndex = 3
        '
        'CFields
        '
        Me.CFields.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CFields.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.CFields.Enabled = False
        Me.CFields.FormattingEnabled = True
        Me.CFields.IntegralHeight = False
        Me.CFields.ItemHeight = 16
        Me.CFields.Location = New System.Drawing.Point(3, 20)
        Me.CFields.Name = "CFields"
        Me.CFields.Size = New System.Drawing.Size(227, 395)
        Me.CFields.TabIndex = 1
        '
        'CFieldsLabel
        '
        Me.CFieldsLabel.AutoSize = True
        Me.CFieldsLabel.FilledWithPoints = False
        Me.CFieldsLabel.FixedTargetControl = Nothing
        Me.CFieldsLabel.Location = New System.Drawing.Point(3, 0)
        Me.CFieldsLabel.Name = "CFieldsLabel"
        Me.CFieldsLabel.Size = New System.Drawing.Size(39, 13)
        Me.CFieldsLabel.TabIndex = 0
        Me.CFieldsLabel.Text = "Felder:"
        '
        'CDetermineAtRuntime
        '
        Me.CDetermineAtRuntime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CDetermineAtRuntime.Enabled = False
        Me.CDetermineAtRuntime.Location = New System.Drawing.Point(3, 450)
        Me.CDetermineAtRuntime.Name = "CDetermineAtRuntime"
        Me.CDetermineAtRuntime.Size = New System.Drawing.Size(213, 27)
        Me.CDetermineAtRuntime.TabIndex = 11
        Me.CDetermineAtRuntime.Text = "Berechnen oder abfragen..."
        Me.CDetermineAtRuntime.UseVisualStyleBackColor = True
        '
        'CConditionRelation
        '
        Me.CConditionRelation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CConditionRelation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CConditionRelation.FormattingEnabled = True
        Me.CConditionRelation.Items.AddRange(New Object() {"wie bei der Feldliste angegeben", """oder"" mit anderen ""oder""-Feldern"})
        Me.CConditionRelation.Location = New System.Drawing.Point(3, 226)
        Me.CConditionRelation.Name = "CConditionRelation"
        Me.CConditionRelation.Size = New System.Drawing.Size(213, 21)
        Me.CConditionRelation.TabIndex = 7
        '
        'CGroupCalculation
        '
        Me.CGroupCalculation.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CGroupCalculation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CGroupCalculation.FormattingEnabled = True
        Me.CGroupCalculation.Location = New System.Drawing.Point(82, 17)
        Me.CGroupCalculation.Name = "CGroupCalculation"
        Me.CGroupCalculation.Size = New System.Drawing.Size(134, 21)
        Me.CGroupCalculation.TabIndex = 2
        '
        'CConditionOperator
        '
        Me.CConditionOperator.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CConditionOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CConditionOperator.FormattingEnabled = True
        Me.CConditionOperator.Items.AddRange(New Object() {"alle erfüllen (""und"")", "eine erfüllen (""oder"")"})
        Me.CConditionOperator.Location = New System.Drawing.Point(3, 196)
        Me.CConditionOperator.Name = "CConditionOperator"
        Me.CConditionOperator.Size = New System.Drawing.Size(213, 21)
        Me.CConditionOperator.TabIndex = 6
        '
        'CFieldInfoLabel
        '
        Me.CFieldInfoLabel.AutoSize = True
        Me.CFieldInfoLabel.FilledWithPoints = False
        Me.CFieldInfoLabel.FixedTargetControl = Nothing
        Me.CFieldInfoLabel.Location = New System.Drawing.Point(3, 0)
        Me.CFieldInfoLabel.Name = "CFieldInfoLabel"
        Me.CFieldInfoLabel.Size = New System.Drawing.Size(30, 13)
        Me.CFieldInfoLabel.TabIndex = 0
        Me.CFieldInfoLabel.Text = "Feld:"
        '
        'CInverted
        '
        Me.CInverted.AutoSize = True
        Me.CInverted.Location = New System.Drawing.Point(3, 298)
        Me.CInverted.Name = "CInverted"
        Me.CInverted.Size = New System.Drawing.Size(169, 17)
        Me.CInverted.TabIndex = 9
        Me.CInverted.Text = "Bedingung umkehren (""nicht"")"
        Me.CInverted.UseVisualStyleBackColor = True
        Me.CInverted.Visible = False
        '
        'CConditionInputFields
        '
        Me.CConditionInputFields.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CConditionInputFields.AutoScroll = True
        Me.CConditionInputFields.Description = ""
        Me.CConditionInputFields.ForcedMinLabelWidth = 0
        Me.CConditionInputFields.Location = New System.Drawing.Point(1, 325)
        Me.CConditionInputFields.Name = "CConditionInputFields"
        Me.CConditionInputFields.ShortcutGenerator = CIsNullCondition1
        Me.CConditionInputFields.Size = New System.Drawing.Size(215, 119)
        Me.CConditionInputFields.TabIndex = 10
        Me.CConditionInputFields.Visible = False
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.CAddCondition, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.CRemoveCondition, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 256)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(213, 36)
        Me.TableLayoutPanel1.TabIndex = 8
        '
        'CAddCondition
        '
        Me.CAddCondition.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CAddCondition.Enabled = False
        Me.CAddCondition.Location = New System.Drawing.Point(0, 3)
        Me.CAddCondition.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.CAddCondition.Name = "CAddCondition"
        Me.CAddCondition.Size = New System.Drawing.Size(103, 30)
        Me.CAddCondition.TabIndex = 0
        Me.CAddCondition.Text = "Hinzufügen"
        Me.CAddCondition.UseVisualStyleBackColor = True
        '
        'CRemoveCondition
        '
        Me.CRemoveCondition.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CRemoveCondition.Enabled = False
        Me.CRemoveCondition.Location = New System.Drawing.Point(109, 3)
        Me.CRemoveCondition.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.CRemoveCondition.Name = "CRemoveCondition"
        Me.CRemoveCondition.Size = New System.Drawing.Size(104, 30)
        Me.CRemoveCondition.TabIndex = 1
        Me.CRemoveCondition.Text = "Entfernen"
        Me.CRemoveCondition.UseVisualStyleBackColor = True
        '
        'CConditions
        '
        Me.CConditions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CConditions.Enabled = False
        Me.CConditions.FormattingEnabled = True
        Me.CConditions.Location = New System.Drawing.Point(3, 106)
        Me.CConditions.Name = "CConditions"
        Me.CConditions.Size = New System.Drawing.Size(213, 82)
        Me.CConditions.TabIndex = 5
        '
        'CConditionsLabel
        '
        Me.CConditionsLabel.AutoSize = True
        Me.CConditionsLabel.FilledWithPoints = False
        Me.CConditionsLabel.FixedTargetControl = Nothing
        Me.CConditionsLabel.Location = New System.Drawing.Point(3, 86)
        Me.CConditionsLabel.Name = "CConditionsLabel"
        Me.CConditionsLabel.Size = New System.Drawing.Size(73, 13)
        Me.CConditionsLabel.TabIndex = 4
        Me.CConditionsLabel.Text = "Bedingungen:"
        '
        'CSortDirection
        '
        Me.CSortDirection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CSortDirection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CSortDirection.Enabled = False
        Me.CSortDirection.FormattingEnabled = True
        Me.CSortDirection.Items.AddRange(New Object() {"nicht sortiert", "aufsteigend sortiert", "absteigend sortiert"})
        Me.CSortDirection.Location = New System.Drawing.Point(3, 47)
        Me.CSortDirection.Name = "CSortDirection"
        Me.CSortDirection.Size = New System.Drawing.Size(213, 21)
        Me.CSortDirection.TabIndex = 3
        '
        'CDisplayValue
        '
        Me.CDisplayValue.AutoSize = True
        Me.CDisplayValue.Enabled = False
        Me.CDisplayValue.Location = New System.Drawing.Point(3, 20)
        Me.CDisplayValue.Name = "CDisplayValue"
        Me.CDisplayValue.Size = New System.Drawing.Size(76, 17)
        Me.CDisplayValue.TabIndex = 1
        Me.CDisplayValue.Text = "ausgeben:"
        Me.CDisplayValue.UseVisualStyleBackColor = True
        '
        'COptionItemSuppressDuplicates
        '
        Me.COptionItemSuppressDuplicates.Name = "COptionItemSuppressDuplicates"
        Me.COptionItemSuppressDuplicates.Size = New System.Drawing.Size(32, 19)
        Me.COptionItemSuppressDuplicates.Text = "Duplikate unterdrücken"
        '
        'COptionItemIncludeStatistics
        '
        Me.COptionItemIncludeStatistics.Name = "COptionItemIncludeStatistics"
        Me.COptionItemIncludeStatistics.Size = New System.Drawing.Size(32, 19)
        Me.COptionItemIncludeStatistics.Text = "Statistiken einschließen"
        '
        'COptionItemTopTen
        '
        Me.COptionItemTopTen.Name = "COptionItemTopTen"
        Me.COptionItemTopTen.Size = New System.Drawing.Size(32, 19)
        Me.COptionItemTopTen.Text = "Top Ten..."
        '
        'COptionItemIgnoreArbitraryRestrictions
        '
        Me.COptionItemIgnoreArbitraryRestrictions.Name = "COptionItemIgnoreArbitraryRestrictions"
        Me.COptionItemIgnoreArbitraryRestrictions.Size = New System.Drawing.Size(32, 19)
        Me.COptionItemIgnoreArbitraryRestrictions.Text = "Willkürliche Einschränkungen ignorieren"
        Me.COptionItemIgnoreArbitraryRestrictions.Visible = False
        '
        'COptionItemResetColumnIndexes
        '
        Me.COptionItemResetColumnIndexes.Name = "COptionItemResetColumnIndexes"
        Me.COptionItemResetColumnIndexes.Size = New System.Drawing.Size(32, 19)
        Me.COptionItemResetColumnIndexes.Text = "Spaltenreihenfolge zurücksetzen"
        '
        'AdHocAnalysisQueryDesignerControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.CSplitContainer1)
        Me.Name = "AdHocAnalysisQueryDesignerControl"
        Me.Size = New System.Drawing.Size(720, 480)
        Me.CSplitContainer1.Panel1.ResumeLayout(False)
        Me.CSplitContainer1.Panel1.PerformLayout()
        Me.CSplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.CSplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CSplitContainer1.ResumeLayout(False)
        Me.CSplitContainer2.Panel1.ResumeLayout(False)
        Me.CSplitContainer2.Panel1.PerformLayout()
        Me.CSplitContainer2.Panel2.ResumeLayout(False)
        Me.CSplitContainer2.Panel2.PerformLayout()
        CType(Me.CSplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CSplitContainer2.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CSplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents CRootTable As System.Windows.Forms.ComboBox
    Friend WithEvents CStartTableLabel As MiraRex.WinForms.Controls.FullSelectLabel
    Friend WithEvents CTableHierarchy As System.Windows.Forms.TreeView
    Friend WithEvents CImportantTablesOnly As System.Windows.Forms.CheckBox
    Friend WithEvents CSplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents CFields As System.Windows.Forms.ListBox
    Friend WithEvents CFieldsLabel As MiraRex.WinForms.Controls.FullSelectLabel
    Friend WithEvents CSortDirection As System.Windows.Forms.ComboBox
    Friend WithEvents CDisplayValue As System.Windows.Forms.CheckBox
    Friend WithEvents CConditions As System.Windows.Forms.ListBox
    Friend WithEvents CConditionsLabel As MiraRex.WinForms.Controls.FullSelectLabel
    Friend WithEvents CConditionInputFields As FieldEntry
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CAddCondition As MiraRex.WinForms.Controls.ButtonMenu
    Friend WithEvents CRemoveCondition As System.Windows.Forms.Button
    Friend WithEvents CInverted As System.Windows.Forms.CheckBox
    Friend WithEvents CTableIconImageList As System.Windows.Forms.ImageList
    Friend WithEvents CFieldInfoLabel As MiraRex.WinForms.Controls.FullSelectLabel
    Friend WithEvents CConditionOperator As System.Windows.Forms.ComboBox
    Friend WithEvents CTableNodeConditionOperator As System.Windows.Forms.ComboBox
    Friend WithEvents CGroupCalculation As System.Windows.Forms.ComboBox
    Friend WithEvents COptions As MiraRex.WinForms.Controls.ButtonMenu
    Friend WithEvents COptionItemSuppressDuplicates As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents COptionItemIncludeStatistics As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents COptionItemTopTen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents COptionItemIgnoreArbitraryRestrictions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents COptionItemResetColumnIndexes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CConditionRelation As System.Windows.Forms.ComboBox
    Friend WithEvents CReferenceTableNodeJoinType As System.Windows.Forms.ComboBox
    Friend WithEvents CDetermineAtRuntime As System.Windows.Forms.Button

End Class
