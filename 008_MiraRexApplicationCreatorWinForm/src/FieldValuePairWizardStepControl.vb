' Shows a wizard step that edits field/value pairs in a field-entry control. Assigning WizardStep
' fills that control from the step's data. Each entry control is bound to its pair, so user edits
' flow back into the pair's Value. The step then drives the UI through its events: enabling,
' focusing and selecting text in fields, and showing or clearing messages beside them.
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.WinForms.Controls

Public Class FieldValuePairWizardStepControl
    Implements IWizardStepControl

    ''' <summary>
    ''' Both collections must be non-null. A field is editable when allFieldsEditable is set or its
    ''' UserInterface value is 0.
    ''' </summary>
    Friend Shared Sub InitializeFieldEntry(ByVal pairs As FieldValuePairCollection, ByVal fieldEntry As FieldEntry,
    ByVal allFieldsEditable As Boolean)
        If pairs Is Nothing Then Throw New ArgumentNullException("pairs")
        If fieldEntry Is Nothing Then Throw New ArgumentNullException("fieldEntry")

        ' Dem FieldEntry alle Felder zuweisen
        For Each Pair As FieldValuePair In pairs
            fieldEntry.EntryFields.Add(Pair.Field, allFieldsEditable Or (Pair.Field.UserInterface = 0))
        Next
        ' Controls must exist before the loop below reads FieldValue and EntryControl, so fields
        ' are registered first and controls created once, after all are added.
        fieldEntry.CreateEntryControls(ControlUsage.UnboundDialog)
        For Each Pair As FieldValuePair In pairs
            ' Initialwert eintragen
            fieldEntry.FieldValue(Pair.Field) = Pair.Value
            ' Binding einrichten
            Dim MyBinding As Binding = fieldEntry.EntryControl(Pair.Field).DataBindings.Add("DatabaseValue", Pair, "Value")
            ' Controls implementing IBindingModeControl choose when the binding writes back to the
            ' pair. Other controls keep the binding's default update mode.
            Dim BindingMode As IBindingModeControl = TryCast(fieldEntry.EntryControl(Pair.Field), IBindingModeControl)
            If BindingMode IsNot Nothing Then
                MyBinding.DataSourceUpdateMode = BindingMode.DataSourceUpdateMode
            End If
        Next
        ' Verbotene Buchstaben (Befehle) ausschließen
        fieldEntry.ShortcutGenerator.ForbiddenCharacters.UnionWith(New Char() {"Z"c, "W"c, "F"c})
        ' Shortcut search runs only after every control exists and the forbidden set is complete.
        fieldEntry.ShortcutGenerator.StartFindingShortcuts()
    End Sub

    Public Property WizardStep As WizardStepBase Implements IWizardStepControl.WizardStep
        Get
            Return myWizardStep
        End Get
        Set(value As WizardStepBase)
            ' Assigning a step of any other type throws at this cast. Nothing is accepted and
            ' skips initialization.
            myWizardStep = CType(value, FieldValuePairWizardStep)
            If myWizardStep IsNot Nothing Then
                CFieldEntry.Description = myWizardStep.Description
                ' The field entry is filled on every non-Nothing assignment.
                InitializeFieldEntry(myWizardStep.Data, CFieldEntry, myWizardStep.AllFieldsEditable)
            End If
        End Set
    End Property
    Private WithEvents myWizardStep As FieldValuePairWizardStep
    Private Sub myWizardStep_EnableFields(sender As Object, e As IUserInterfaceEnableFieldsConnector.EnableFieldsEventArgs) Handles myWizardStep.EnableFields
        CFieldEntry.EntryControl(e.Field).Enabled = e.Enable
    End Sub
    Private Sub myWizardStep_ErrorMessage(sender As Object, e As ErrorMessageEventArgs) Handles myWizardStep.ErrorMessage
        If Not e.Field Is Nothing Then
            CFieldEntry.ShowError(e.Field, e.Message)
        End If
    End Sub
    Private Sub myWizardStep_ResetErrors(sender As Object, e As EventArgs) Handles myWizardStep.ResetErrors
        CFieldEntry.ResetErrors()
    End Sub
    ''' <summary>
    ''' Warnings use the same ShowError display as errors. Messages without a field are not shown.
    ''' </summary>
    Private Sub myWizardStep_WarningMessage(sender As Object, e As WarningMessageEventArgs) Handles myWizardStep.WarningMessage
        If Not e.Field Is Nothing Then
            CFieldEntry.ShowError(e.Field, e.Message)
        End If
    End Sub
    Private Sub myWizardStep_SetFieldFocus(sender As Object, e As IUserInterfaceEnableFieldsConnector.SetFieldFocusEventArgs) Handles myWizardStep.SetFieldFocus
        CFieldEntry.EntryControl(e.Field).Focus()
    End Sub
    Public Sub CompleteInitialization() Implements IWizardStepControl.CompleteInitialization
    End Sub

    Private Sub myWizardStep_SelectFieldText(sender As Object, e As IUserInterfaceEnableFieldsConnector.SelectFieldTextEventArgs) Handles myWizardStep.SelectFieldText
        Dim TextBox As System.Windows.Forms.TextBox = TryCast(CFieldEntry.EntryControl(e.Field), System.Windows.Forms.TextBox)
        If TextBox IsNot Nothing Then
            ' Only TextBox controls are handled, and out-of-range requests are ignored: with text
            ' length 5, start 3 and length 2 selects the last two characters, while length 3 does
            ' nothing.
            If e.Start >= 0 AndAlso e.Length >= 0 AndAlso e.Start + e.Length <= TextBox.Text.Length Then
                TextBox.Select(e.Start, e.Length)
            End If
        End If
    End Sub
End Class
