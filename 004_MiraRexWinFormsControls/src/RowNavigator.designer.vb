Partial Public Class RowNavigator
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

#Region "Windows Form-Designer generierter Code "
    Protected WithEvents cBtnNew As System.Windows.Forms.Button
    Protected WithEvents cBtnMoveLast As System.Windows.Forms.Button
    Protected WithEvents cBtnMoveNext As RepeatButton
    Protected WithEvents cTxtRowNumber As System.Windows.Forms.TextBox
    Protected WithEvents cBtnMovePrevious As RepeatButton
    Protected WithEvents cBtnMoveFirst As System.Windows.Forms.Button
    Protected WithEvents cBtnDelete As System.Windows.Forms.Button
    Protected WithEvents cBtnSearch As System.Windows.Forms.Button
    Protected WithEvents cToolTip As System.Windows.Forms.ToolTip
    Protected WithEvents cTxtRowCount As System.Windows.Forms.TextBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New ComponentModel.Container
        Me.cBtnNew = New System.Windows.Forms.Button
        Me.cBtnMoveLast = New System.Windows.Forms.Button
        Me.cTxtRowNumber = New System.Windows.Forms.TextBox
        Me.cBtnMoveFirst = New System.Windows.Forms.Button
        Me.cBtnDelete = New System.Windows.Forms.Button
        Me.cBtnSearch = New System.Windows.Forms.Button
        Me.cToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.cBtnMoveNext = New MiraRex.WinForms.Controls.RepeatButton
        Me.cBtnMovePrevious = New MiraRex.WinForms.Controls.RepeatButton
        Me.cTxtRowCount = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'cBtnNew
        '
        Me.cBtnNew.Dock = System.Windows.Forms.DockStyle.Left
        Me.cBtnNew.Enabled = False
        Me.cBtnNew.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cBtnNew.Location = New System.Drawing.Point(168, 0)
        Me.cBtnNew.Name = "cBtnNew"
        Me.cBtnNew.Size = New System.Drawing.Size(48, 24)
        Me.cBtnNew.TabIndex = 5
        Me.cBtnNew.TabStop = False
        Me.cBtnNew.Text = "&Neu"
        Me.cToolTip.SetToolTip(Me.cBtnNew, "Bereitet die Erfassung eines neuen Datensatzes vor")
        '
        'cBtnMoveLast
        '
        Me.cBtnMoveLast.Dock = System.Windows.Forms.DockStyle.Left
        Me.cBtnMoveLast.Enabled = False
        Me.cBtnMoveLast.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cBtnMoveLast.Location = New System.Drawing.Point(144, 0)
        Me.cBtnMoveLast.Name = "cBtnMoveLast"
        Me.cBtnMoveLast.Size = New System.Drawing.Size(24, 24)
        Me.cBtnMoveLast.TabIndex = 4
        Me.cBtnMoveLast.TabStop = False
        Me.cBtnMoveLast.Text = ">|"
        Me.cToolTip.SetToolTip(Me.cBtnMoveLast, "Zeigt den letzten Datensatz an")
        '
        'cTxtRowNumber
        '
        Me.cTxtRowNumber.BackColor = System.Drawing.SystemColors.Window
        Me.cTxtRowNumber.Dock = System.Windows.Forms.DockStyle.Left
        Me.cTxtRowNumber.Location = New System.Drawing.Point(48, 0)
        Me.cTxtRowNumber.Multiline = True
        Me.cTxtRowNumber.Name = "cTxtRowNumber"
        Me.cTxtRowNumber.Size = New System.Drawing.Size(72, 24)
        Me.cTxtRowNumber.TabIndex = 0
        Me.cTxtRowNumber.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.cToolTip.SetToolTip(Me.cTxtRowNumber, "Die laufende Nummer des angezeigten Datensatzes. Sie können eine andere Zahl eingeb" & _
                "en, um einen anderen Datensatz anzuzeigen.")
        '
        'cBtnMoveFirst
        '
        Me.cBtnMoveFirst.Dock = System.Windows.Forms.DockStyle.Left
        Me.cBtnMoveFirst.Enabled = False
        Me.cBtnMoveFirst.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cBtnMoveFirst.Location = New System.Drawing.Point(0, 0)
        Me.cBtnMoveFirst.Name = "cBtnMoveFirst"
        Me.cBtnMoveFirst.Size = New System.Drawing.Size(24, 24)
        Me.cBtnMoveFirst.TabIndex = 1
        Me.cBtnMoveFirst.TabStop = False
        Me.cBtnMoveFirst.Text = "|<"
        Me.cToolTip.SetToolTip(Me.cBtnMoveFirst, "Zeigt den ersten Datensatz an")
        '
        'cBtnDelete
        '
        Me.cBtnDelete.Dock = System.Windows.Forms.DockStyle.Right
        Me.cBtnDelete.Enabled = False
        Me.cBtnDelete.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cBtnDelete.Location = New System.Drawing.Point(560, 0)
        Me.cBtnDelete.Name = "cBtnDelete"
        Me.cBtnDelete.Size = New System.Drawing.Size(80, 24)
        Me.cBtnDelete.TabIndex = 8
        Me.cBtnDelete.Text = "L&öschen"
        Me.cToolTip.SetToolTip(Me.cBtnDelete, "Löscht den angezeigten Datensatz")
        '
        'cBtnSearch
        '
        Me.cBtnSearch.Dock = System.Windows.Forms.DockStyle.Right
        Me.cBtnSearch.Enabled = False
        Me.cBtnSearch.Location = New System.Drawing.Point(480, 0)
        Me.cBtnSearch.Name = "cBtnSearch"
        Me.cBtnSearch.Size = New System.Drawing.Size(80, 24)
        Me.cBtnSearch.TabIndex = 7
        Me.cBtnSearch.Text = "S&uchen..."
        Me.cToolTip.SetToolTip(Me.cBtnSearch, "Sucht einen Datensatz")
        '
        'cBtnMoveNext
        '
        Me.cBtnMoveNext.Dock = System.Windows.Forms.DockStyle.Left
        Me.cBtnMoveNext.Enabled = False
        Me.cBtnMoveNext.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cBtnMoveNext.Location = New System.Drawing.Point(120, 0)
        Me.cBtnMoveNext.Name = "cBtnMoveNext"
        Me.cBtnMoveNext.Size = New System.Drawing.Size(24, 24)
        Me.cBtnMoveNext.TabIndex = 3
        Me.cBtnMoveNext.TabStop = False
        Me.cBtnMoveNext.Text = ">"
        Me.cToolTip.SetToolTip(Me.cBtnMoveNext, "Zeigt den nächsten Datensatz an")
        '
        'cBtnMovePrevious
        '
        Me.cBtnMovePrevious.Dock = System.Windows.Forms.DockStyle.Left
        Me.cBtnMovePrevious.Enabled = False
        Me.cBtnMovePrevious.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cBtnMovePrevious.Location = New System.Drawing.Point(24, 0)
        Me.cBtnMovePrevious.Name = "cBtnMovePrevious"
        Me.cBtnMovePrevious.Size = New System.Drawing.Size(24, 24)
        Me.cBtnMovePrevious.TabIndex = 2
        Me.cBtnMovePrevious.TabStop = False
        Me.cBtnMovePrevious.Text = "<"
        Me.cToolTip.SetToolTip(Me.cBtnMovePrevious, "Zeigt den vorherigen Datensatz an")
        '
        'cTxtRowCount
        '
        Me.cTxtRowCount.BackColor = System.Drawing.SystemColors.Control
        Me.cTxtRowCount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cTxtRowCount.Enabled = False
        Me.cTxtRowCount.Location = New System.Drawing.Point(216, 0)
        Me.cTxtRowCount.Multiline = True
        Me.cTxtRowCount.Name = "cTxtRowCount"
        Me.cTxtRowCount.ReadOnly = True
        Me.cTxtRowCount.Size = New System.Drawing.Size(264, 24)
        Me.cTxtRowCount.TabIndex = 6
        Me.cTxtRowCount.TabStop = False
        '
        'RowNavigator
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.cTxtRowCount)
        Me.Controls.Add(Me.cBtnSearch)
        Me.Controls.Add(Me.cBtnDelete)
        Me.Controls.Add(Me.cBtnNew)
        Me.Controls.Add(Me.cBtnMoveLast)
        Me.Controls.Add(Me.cBtnMoveNext)
        Me.Controls.Add(Me.cTxtRowNumber)
        Me.Controls.Add(Me.cBtnMovePrevious)
        Me.Controls.Add(Me.cBtnMoveFirst)
        Me.Name = "RowNavigator"
        Me.Size = New System.Drawing.Size(640, 24)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region

End Class
