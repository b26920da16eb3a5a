<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TableEditorRowNavigator
  Inherits MiraRex.WinForms.Controls.RowNavigator

  'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso components IsNot Nothing Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Wird vom Windows Form-Designer benötigt.
  Private components As System.ComponentModel.IContainer

  'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
  'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
  'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.CTableAction = New MiraRex.ApplicationCreator.WinForms.TableActionButton()
    Me.cBtnReturnToCallingForm = New System.Windows.Forms.Button()
    Me.SuspendLayout()
    '
    'cBtnNew
    '
    Me.cBtnNew.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!)
    Me.cToolTip.SetToolTip(Me.cBtnNew, "Bereitet die Erfassung eines neuen Datensatzes vor")
    '
    'cBtnMoveLast
    '
    Me.cToolTip.SetToolTip(Me.cBtnMoveLast, "Zeigt den letzten Datensatz an")
    '
    'cBtnMoveNext
    '
    Me.cToolTip.SetToolTip(Me.cBtnMoveNext, "Zeigt den nächsten Datensatz an")
    '
    'cTxtRowNumber
    '
    Me.cToolTip.SetToolTip(Me.cTxtRowNumber, "Die laufende Nummer des angezeigten Datensatzes. Sie können eine andere Zahl eing" & _
            "eben, um einen anderen Datensatz anzuzeigen.")
    '
    'cBtnMovePrevious
    '
    Me.cToolTip.SetToolTip(Me.cBtnMovePrevious, "Zeigt den vorherigen Datensatz an")
    '
    'cBtnMoveFirst
    '
    Me.cToolTip.SetToolTip(Me.cBtnMoveFirst, "Zeigt den ersten Datensatz an")
    '
    'cBtnDelete
    '
    Me.cBtnDelete.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!)
    Me.cBtnDelete.Location = New System.Drawing.Point(688, 0)
    Me.cBtnDelete.TabIndex = 10
    Me.cToolTip.SetToolTip(Me.cBtnDelete, "Löscht den angezeigten Datensatz")
    '
    'cBtnSearch
    '
    Me.cBtnSearch.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!)
    Me.cBtnSearch.Location = New System.Drawing.Point(608, 0)
    Me.cBtnSearch.TabIndex = 9
    Me.cToolTip.SetToolTip(Me.cBtnSearch, "Sucht einen Datensatz")
    '
    'cTxtRowCount
    '
    Me.cTxtRowCount.Size = New System.Drawing.Size(237, 24)
    '
    'CTableAction
    '
    Me.CTableAction.Dock = System.Windows.Forms.DockStyle.Right
    Me.CTableAction.Location = New System.Drawing.Point(528, 0)
    Me.CTableAction.Name = "CTableAction"
    Me.CTableAction.Size = New System.Drawing.Size(80, 24)
    Me.CTableAction.TabIndex = 8
    Me.CTableAction.Text = "Extras"
    Me.cToolTip.SetToolTip(Me.CTableAction, "Führt eine Aktion auf dem Datensatz aus")
    Me.CTableAction.UseVisualStyleBackColor = True
    Me.CTableAction.Visible = False
    '
    'cBtnReturnToCallingForm
    '
    Me.cBtnReturnToCallingForm.Dock = System.Windows.Forms.DockStyle.Right
    Me.cBtnReturnToCallingForm.Location = New System.Drawing.Point(453, 0)
    Me.cBtnReturnToCallingForm.Name = "cBtnReturnToCallingForm"
    Me.cBtnReturnToCallingForm.Size = New System.Drawing.Size(75, 24)
    Me.cBtnReturnToCallingForm.TabIndex = 7
    Me.cBtnReturnToCallingForm.Text = "Zurück"
    Me.cBtnReturnToCallingForm.UseVisualStyleBackColor = True
    Me.cBtnReturnToCallingForm.Visible = False
    '
    'TableEditorRowNavigator
    '
    Me.Controls.Add(Me.cBtnReturnToCallingForm)
    Me.Controls.Add(Me.CTableAction)
    Me.Name = "TableEditorRowNavigator"
    Me.Size = New System.Drawing.Size(768, 24)
    Me.Controls.SetChildIndex(Me.cBtnMoveFirst, 0)
    Me.Controls.SetChildIndex(Me.cBtnMovePrevious, 0)
    Me.Controls.SetChildIndex(Me.cTxtRowNumber, 0)
    Me.Controls.SetChildIndex(Me.cBtnMoveNext, 0)
    Me.Controls.SetChildIndex(Me.cBtnMoveLast, 0)
    Me.Controls.SetChildIndex(Me.cBtnNew, 0)
    Me.Controls.SetChildIndex(Me.cBtnDelete, 0)
    Me.Controls.SetChildIndex(Me.cBtnSearch, 0)
    Me.Controls.SetChildIndex(Me.CTableAction, 0)
    Me.Controls.SetChildIndex(Me.cBtnReturnToCallingForm, 0)
    Me.Controls.SetChildIndex(Me.cTxtRowCount, 0)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents CTableAction As MiraRex.ApplicationCreator.WinForms.TableActionButton
  Friend WithEvents cBtnReturnToCallingForm As System.Windows.Forms.Button

End Class
