' A dialog that pairs a query designer control with a query execution control, both given the same
' query definition. It lets the user run the query and copy the results. It can also copy the
' definition to the clipboard as VB code, SQL text or serialized XML, or open a live-link wizard
' for it. While a query runs, every input is disabled, and the closing handler reads the Cancel
' button's enabled state to refuse closing during that time. Column moves in the results are
' written back as field display order, and a display order reset in the designer discards the
' results.
Imports MiraRex.ApplicationCreator.AdHocAnalysis
Imports MiraRex.WinForms.StandardForms

Public Class AdHocAnalysisQueryDesignerDialog

    Inherits Global.MiraRex.WinForms.StandardForms.PersistentAppearanceForm


    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        ScaleFormToScaleFactor()
        ' After the form-wide scaling, the execution control is scaled by the inverse factor,
        ' which undoes the scaling for that control alone; for example, a factor of 1.25 gives 0.8
        ' in both directions.
        With Me.CAdHocAnalysisQueryExecutionControl
            .Scale(New SizeF(1.0! / VisualStyleForm.FormScalingFactor, 1.0! / VisualStyleForm.FormScalingFactor))
        End With

    End Sub

    Private Sub CExecute_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CExecute.Click
        ' A query with no output field is refused with a warning before any control is disabled,
        ' so nothing needs restoring on this path.
        If Me.QueryDefinition.GetOutputFields.Count = 0 Then
            MessageBox.Show(Me, "Sie müssen mindestens ein Feld ausgeben lassen.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Disabling Cancel here also makes FormClosing cancel any close attempt until the Finally
        ' block re-enables it, even if Execute throws.
        Me.CAdHocAnalysisQueryDesignerControl.Enabled = False
        Me.CExecute.Enabled = False
        Me.CCopy.Enabled = False
        Me.COK.Enabled = False
        Me.CCancel.Enabled = False
        Try
            Me.CAdHocAnalysisQueryExecutionControl.Execute()
        Finally
            Me.CAdHocAnalysisQueryDesignerControl.Enabled = True
            Me.CExecute.Enabled = True
            ' Unlike the other buttons, Copy comes back enabled only when the execution control
            ' reports that there is something to copy.
            Me.CCopy.Enabled = Me.CAdHocAnalysisQueryExecutionControl.CanCopy
            Me.COK.Enabled = True
            Me.CCancel.Enabled = True
        End Try
    End Sub

    Protected Overrides ReadOnly Property PersistedAppearanceKey() As String
        Get
            Return "AdHocAnalysisQueryDesignerDialog Appearance"
        End Get
    End Property


    Public Property QueryDefinition() As MiraRex.ApplicationCreator.AdHocAnalysis.QueryDefinition
        Get
            Return Me.CAdHocAnalysisQueryDesignerControl.QueryDefinition
        End Get
        Set(ByVal value As MiraRex.ApplicationCreator.AdHocAnalysis.QueryDefinition)
            Me.CAdHocAnalysisQueryDesignerControl.QueryDefinition = value
            Me.CAdHocAnalysisQueryExecutionControl.QueryDefinition = value
            ' Live link is enabled only when a definition is set, because the wizard is built from
            ' QueryDefinition.
            Me.CLiveLink.Enabled = Not value Is Nothing
        End Set
    End Property

    Private Sub CCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CCopy.Click
        Me.CAdHocAnalysisQueryExecutionControl.CopyToClipboard()
    End Sub

    Private Sub AdHocAnalysisQueryDesignerDialog_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' A disabled Cancel button marks a running query, so closing is cancelled; otherwise any
        ' pending result formatting is cancelled before the form closes.
        If Me.CCancel.Enabled Then
            Me.CAdHocAnalysisQueryExecutionControl.CancelFormatting()
        Else
            e.Cancel = True
        End If
    End Sub

    Private Sub AdHocAnalysisQueryDesignerDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        Me.ButtonMenuCopyCode.Visible = False
        Me.ButtonMenuCopyCode.Visible = True

        Me.ButtonMenuCopyCode.MenuItems.Add(Me.OptionItemCopyCodeVB)
        Me.ButtonMenuCopyCode.MenuItems.Add(Me.OptionItemCopyCodeSQL)
        Me.ButtonMenuCopyCode.MenuItems.Add(Me.OptionItemCopyCodeXML)
        Me.OptionItemCopyCodeVB.Enabled = True
        Me.OptionItemCopyCodeSQL.Enabled = True
        Me.OptionItemCopyCodeXML.Enabled = True

        ' The designer control receives the form's shortcut generator before the dialog's own
        ' buttons are added, and shortcut finding starts only once all of them have been added.
        Me.CAdHocAnalysisQueryDesignerControl.UseShortcutGenerator(MyBase.ShortcutGenerator)
        With MyBase.ShortcutGenerator
            .Add(Me.COK)
            .Add(Me.CCancel)
            .Add(Me.CCopy)
            .Add(Me.CExecute)
            .Add(Me.CLiveLink)
            .Add(Me.ButtonMenuCopyCode)
        End With
        MyBase.ShortcutGenerator.StartFindingShortcuts()


    End Sub

    Private Sub CAdHocAnalysisQueryExecutionControl_QueryFinished(ByVal sender As Object, ByVal e As System.EventArgs) Handles CAdHocAnalysisQueryExecutionControl.QueryFinished
        ' Copy availability is refreshed whenever the execution control raises QueryFinished, not
        ' only when the Execute call returns.
        Me.CCopy.Enabled = Me.CAdHocAnalysisQueryExecutionControl.CanCopy
    End Sub

    Private Sub CLiveLink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CLiveLink.Click
        WizardDialog.InvokeWizard(Me, New AdHocAnalysisLiveLinkWizard(Me.QueryDefinition))
    End Sub

    Private Sub OptionItemCopyCodeVB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptionItemCopyCodeVB.Click
        ' Each copy option clears the clipboard and then puts in text generated from the current
        ' definition.
        System.Windows.Forms.Clipboard.Clear()
        System.Windows.Forms.Clipboard.SetText(Me.QueryDefinition.GetVBCode())
    End Sub

    Private Sub OptionItemCopyCodeSQL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptionItemCopyCodeSQL.Click
        System.Windows.Forms.Clipboard.Clear()
        ' SqlStatementStyles.None is passed, so the SQL text is produced without any extra
        ' statement style option.
        System.Windows.Forms.Clipboard.SetText(Me.QueryDefinition.GetSqlStatement(SqlStatementStyles.None))
    End Sub

    Private Sub OptionItemCopyCodeXML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptionItemCopyCodeXML.Click
        System.Windows.Forms.Clipboard.Clear()
        System.Windows.Forms.Clipboard.SetText(Me.QueryDefinition.Serialize())
    End Sub

    Private Sub CAdHocAnalysisQueryExecutionControl_FieldColumnMoved(ByVal sender As Object, ByVal e As MiraRex.ApplicationCreator.WinForms.AdHocAnalysisQueryExecutionControl.FieldColumnMovedArgs) Handles CAdHocAnalysisQueryExecutionControl.FieldColumnMoved
        ' A result column moved by the user is stored as the new display order of the matching
        ' field; a field not found in the definition is ignored.
        Dim fi As FieldInfo = Me.CAdHocAnalysisQueryDesignerControl.QueryDefinition.FindFieldInfo(e.Field)
        If Not fi Is Nothing Then
            fi.DisplayOrder = e.NewIndex
        End If
    End Sub

    Private Sub CAdHocAnalysisQueryDesignerControl_FieldDisplayOrderReset(ByVal sender As Object, ByVal e As System.EventArgs) Handles CAdHocAnalysisQueryDesignerControl.FieldDisplayOrderReset
        ' Resetting the field display order in the designer discards the current results held by
        ' the execution control.
        Me.CAdHocAnalysisQueryExecutionControl.ResetQueryResults()
    End Sub
End Class
