' Lets the user build a list of values for a wizard step. Assigning WizardStep binds the list box
' to the step's Data through a BindingSource and creates an entry control from the step's
' Template. The Add and Remove buttons insert or delete entries in Data and then rebind the list.
' Selecting a list item copies its Tag back into the entry control. Edits in the entry control
' re-run validation, which sets the buttons and the error label. On commit, a value that was typed
' but never added raises a Yes/No/Cancel prompt that can add it or block the commit.
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.WinForms.StandardForms
Imports MiraRex.WinForms.Controls

Public Class AddRemoveValuesWizardStepControl

#Region "Constructor"

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region "Properties"

    Private WithEvents myWizardStep As AddRemoveValuesWizardStep
    Private myValueControl As Control
    ''' <summary>
    ''' Set while removing, so the CurrentItemChanged raised by rebinding does not load the
    ''' neighbouring item into the entry control.
    ''' </summary>
    Private myDisableCurrentItemChanged As Boolean
    ''' <summary>
    ''' True when the user entered a non-null value that has not been added yet. Add, Remove and
    ''' loading a list item clear it, and Committing reads it.
    ''' </summary>
    Private myHasPendingChangesForAdd As Boolean

#End Region

#Region "Private implementation"

    ''' <summary>
    ''' Does nothing until WizardStep has created the entry control. Add is enabled for any non-null
    ''' value, even an invalid one, because AddItem does the rejecting. The label shows the
    ''' template's message, which is empty for a valid value.
    ''' </summary>
    Private Sub EnableButtons()
        If myEntryControl IsNot Nothing Then
            If Convert.IsDBNull(myEntryControl.DatabaseValue) Then
                CtlAdd.Enabled = False
                CtlErrorMessage.Text = String.Empty
            Else
                CtlAdd.Enabled = True
                Dim message As String = myWizardStep.Template.GetValueErrorMessage(myEntryControl.DatabaseValue)
                If message.Length = 0 And Not myWizardStep.Data.ContainsTag(myEntryControl.DatabaseValue) Then
                    CtlErrorMessage.Text = String.Empty
                Else
                    CtlErrorMessage.Text = message
                End If
            End If
            CtlRemove.Enabled = CtlList.SelectedIndex >= 0
        End If
    End Sub

    Private Sub UpdateList()
        ' Data is changed directly rather than through the binding source, so the list must be
        ' re-read after each change.
        CtlListBindingSource.ResetBindings(False)
        EnableButtons()
    End Sub

    Private Sub FocusValueControl()
        myValueControl.Focus()
        Dim fullySelectableControl As IFullySelectableControl = TryCast(myValueControl, IFullySelectableControl)
        If fullySelectableControl IsNot Nothing Then
            fullySelectableControl.SelectFullContent()
        End If
    End Sub

    ''' <summary>
    ''' When the list is empty, Current is Nothing and the entry is cleared to DBNull.
    ''' </summary>
    Private Sub SetEntrycontrolToCurrentItemValue()
        If myEntryControl IsNot Nothing AndAlso Not myDisableCurrentItemChanged Then
            If CtlListBindingSource.Current Is Nothing Then
                myEntryControl.DatabaseValue = DBNull.Value
            Else
                myEntryControl.DatabaseValue = DirectCast(CtlListBindingSource.Current, AddRemoveValuesWizardStepEntry).Tag
            End If
            ' Cleared after the assignment, so a value loaded from the list is never treated as a
            ' pending addition on commit.
            myHasPendingChangesForAdd = False
        End If
    End Sub

    ''' <summary>
    ''' Beeps and returns False only when the template reports an error. A duplicate is skipped
    ''' silently but still returns True, so a commit can go ahead.
    ''' </summary>
    Private Function AddItem() As Boolean
        If myWizardStep.Template.GetValueErrorMessage(myEntryControl.DatabaseValue).Length > 0 Then
            Beep()
            Return False
        End If
        If Not myWizardStep.Data.ContainsTag(myEntryControl.DatabaseValue) Then
            myWizardStep.Data.Add(New AddRemoveValuesWizardStepEntry(myEntryControl.DatabaseValue, myWizardStep.Template.FormatValue(myEntryControl.DatabaseValue)))
            UpdateList()
            ' The new entry was appended, so selecting the last index shows it.
            CtlList.SelectedIndex = CtlList.Items.Count - 1
            FocusValueControl()
        End If
        Return True
    End Function

    Private Sub RemoveItem()
        myDisableCurrentItemChanged = True
        Try
            ' Remove is enabled only when SelectedIndex is at least 0.
            myWizardStep.Data.RemoveAt(CtlList.SelectedIndex)
            UpdateList()
            FocusValueControl()
        Finally
            myDisableCurrentItemChanged = False
        End Try
    End Sub

    Private WithEvents myEntryControl As IDataControl

    Private Sub myEntryControl_ContentChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles myEntryControl.ContentChanged
        EnableButtons()
    End Sub

    Private Sub myEntryControl_DatabaseValueChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles myEntryControl.DatabaseValueChanged
        ' Clearing the entry to DBNull leaves nothing pending, so committing then asks no
        ' question.
        myHasPendingChangesForAdd = Not Convert.IsDBNull(myEntryControl.DatabaseValue)
        EnableButtons()
    End Sub

    Private Sub CtlAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CtlAdd.Click
        AddItem()
        ' Cleared even when AddItem refused an invalid value, so the commit will not prompt for it
        ' again.
        myHasPendingChangesForAdd = False
    End Sub

    Private Sub CtlRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CtlRemove.Click
        RemoveItem()
        myHasPendingChangesForAdd = False
    End Sub

    Private Sub CtlList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CtlList.SelectedIndexChanged
        EnableButtons()
    End Sub

    Private Sub CtlListBindingSource_CurrentItemChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CtlListBindingSource.CurrentItemChanged
        SetEntrycontrolToCurrentItemValue()
    End Sub

    ''' <summary>
    ''' Clicking the item that is already current does not move the position, so the click handler
    ''' also copies its value back.
    ''' </summary>
    Private Sub CtlList_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CtlList.Click
        SetEntrycontrolToCurrentItemValue()
    End Sub

    Private Sub myWizardStep_Committing(ByVal sender As System.Object, ByVal e As MiraRex.ApplicationCreator.Wizards.WizardStepBase.CommittingEventArgs) Handles myWizardStep.Committing
        ' Yes adds the value and lets the commit depend on whether it was valid. No commits
        ' without adding it. Cancel blocks the commit. A value that is already in Data causes no
        ' prompt.
        If myHasPendingChangesForAdd AndAlso Not myWizardStep.Data.ContainsTag(myEntryControl.DatabaseValue) Then
            Select Case MessageBox.Show(Me, String.Format("Möchten Sie '{0}' hinzufügen?", myWizardStep.Template.FormatValue(myEntryControl.DatabaseValue)), myWizardStep.FriendlyName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                Case System.Windows.Forms.DialogResult.Yes
                    e.MayCommit = AddItem()
                Case System.Windows.Forms.DialogResult.No
                    'do not add
                Case System.Windows.Forms.DialogResult.Cancel
                    e.MayCommit = False
            End Select
        End If
    End Sub

#End Region

#Region "Overrides"

    Public Overrides Property WizardStep() As WizardStepBase
        Get
            Return myWizardStep
        End Get
        Set(ByVal value As WizardStepBase)
            ' A step of any other type throws here, and Nothing skips the whole setup.
            myWizardStep = DirectCast(value, AddRemoveValuesWizardStep)
            If myWizardStep IsNot Nothing Then
                CtlListBindingSource.DataSource = myWizardStep.Data
                CtlList.ValueMember = "Tag"
                CtlList.DisplayMember = "Text"
                myValueControl = ApplicationCompleter.CreateControlUsingDefaultCreators(New ControlCreatorInfo(myWizardStep.Template.Clone(False), True, False, False))
                CtlEntryFieldPanel.Controls.Add(myValueControl)
                myValueControl.Dock = DockStyle.Fill
                ' The created control must implement IDataControl, or this cast throws.
                myEntryControl = DirectCast(myValueControl, IDataControl)
                VisualStyleForm.ScaleControlToScaleFactor(Me)
                UpdateList()
            End If
        End Set
    End Property

    Public Overrides Sub CompleteInitialization()
    End Sub

#End Region

End Class
