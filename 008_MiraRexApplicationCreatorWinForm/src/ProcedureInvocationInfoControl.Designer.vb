<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProcedureInvocationInfoControl
    Inherits System.Windows.Forms.UserControl
#Region "Vom Windows Form-Designer generierter Code"


    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.CProcedureName = New System.Windows.Forms.Label
        Me.CParameterValues = New System.Windows.Forms.DataGridView
        Me.IdentifierNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ValueTextColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        CType(Me.CParameterValues, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CProcedureName
        '
        Me.CProcedureName.BackColor = System.Drawing.SystemColors.ControlLight
        Me.CProcedureName.Dock = System.Windows.Forms.DockStyle.Top
        Me.CProcedureName.Location = New System.Drawing.Point(0, 0)
        Me.CProcedureName.Name = "CProcedureName"
        Me.CProcedureName.Size = New System.Drawing.Size(256, 24)
        Me.CProcedureName.TabIndex = 0
        '
        'CParameterValues
        '
        Me.CParameterValues.AllowUserToAddRows = False
        Me.CParameterValues.AllowUserToDeleteRows = False
        Me.CParameterValues.AllowUserToResizeColumns = False
        Me.CParameterValues.AllowUserToResizeRows = False
        Me.CParameterValues.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.CParameterValues.BackgroundColor = System.Drawing.SystemColors.Control
        Me.CParameterValues.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.CParameterValues.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        Me.CParameterValues.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.CParameterValues.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.IdentifierNameColumn, Me.ValueTextColumn})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.CParameterValues.DefaultCellStyle = DataGridViewCellStyle1
        Me.CParameterValues.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CParameterValues.GridColor = System.Drawing.SystemColors.ControlLight
        Me.CParameterValues.Location = New System.Drawing.Point(0, 24)
        Me.CParameterValues.Name = "CParameterValues"
        Me.CParameterValues.ReadOnly = True
        Me.CParameterValues.RowHeadersVisible = False
        Me.CParameterValues.RowHeadersWidth = 40
        Me.CParameterValues.RowTemplate.Height = 24
        Me.CParameterValues.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.CParameterValues.ShowCellErrors = False
        Me.CParameterValues.ShowEditingIcon = False
        Me.CParameterValues.ShowRowErrors = False
        Me.CParameterValues.Size = New System.Drawing.Size(256, 168)
        Me.CParameterValues.TabIndex = 1
        '
        'IdentifierNameColumn
        '
        Me.IdentifierNameColumn.HeaderText = "Parameter"
        Me.IdentifierNameColumn.Name = "IdentifierNameColumn"
        Me.IdentifierNameColumn.ReadOnly = True
        Me.IdentifierNameColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'ValueTextColumn
        '
        Me.ValueTextColumn.HeaderText = "Einstellung"
        Me.ValueTextColumn.Name = "ValueTextColumn"
        Me.ValueTextColumn.ReadOnly = True
        Me.ValueTextColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'ProcedureInvocationInfoControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Controls.Add(Me.CParameterValues)
        Me.Controls.Add(Me.CProcedureName)
        Me.Name = "ProcedureInvocationInfoControl"
        Me.Size = New System.Drawing.Size(256, 192)
        CType(Me.CParameterValues, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CProcedureName As System.Windows.Forms.Label
    Friend WithEvents CParameterValues As System.Windows.Forms.DataGridView
    Friend WithEvents IdentifierNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ValueTextColumn As System.Windows.Forms.DataGridViewTextBoxColumn

#End Region

End Class
