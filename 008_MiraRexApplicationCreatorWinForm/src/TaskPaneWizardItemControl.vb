Imports MiraRex.ApplicationCreator.TaskPane
Imports MiraRex.ApplicationCreator.TaskPane.TaskPaneContainer

''' <summary>
''' A control implementing a <see cref="WizardItem" /> in a <see cref="TaskPaneContainer" />.
''' </summary>
Public Class TaskPaneWizardItemControl
    Inherits TaskPaneLinkItemControlBase

#Region "Constructor"

    ''' <summary>
    ''' Creates a new instance of <c>TaskPaneWizardItemControl</c>.
    ''' </summary>
    Public Sub New()
    End Sub

#End Region

#Region "TaskPaneLinkItemClicked"

    ''' <summary>
    ''' Invokes the <see cref="WizardBase" /> returned by <see cref="WizardItem.CreateWizard" />.
    ''' </summary>
    ''' <param name="sender">The <c>TaskPaneWizardItemControl</c> generating the event.</param>
    ''' <param name="e">The data associated with the raised event.</param>
    Private Sub TaskPaneWizardItemControl_TaskPaneLinkItemClicked(sender As Object, e As EventArgs) _
      Handles Me.TaskPaneLinkItemClicked
        ' Every click creates a new wizard from the item and shows it against the
        ' application's main form. The item must be a WizardItem, or CType throws.
        WizardDialog.InvokeWizard(Global.MiraRex.ApplicationCreator.WinForms.ApplicationCompleter.DefaultApplicationCompleter.MainForm,
                                  CType(Me.TaskPaneItem, WizardItem).CreateWizard())
    End Sub

#End Region

#Region "CreateTaskPaneControls"

    ''' <summary>
    ''' Called by <see cref="TaskPaneLinkItemControlBase.CreateTaskPaneControls" />. 
    ''' If <see cref="LinkItemControlBase.Icon" /> is nothing, it is set to
    ''' <see cref="My.Resources.DefaultInvokeWizardTaskPaneIcon" />.
    ''' </summary>
    ''' <param name="factory">The factory for creating controls. Must not be Nothing.</param>
    ''' <returns>True if the method was executed successfully, False otherwise.</returns>
    Public Overrides Function CreateTaskPaneControls(factory As TaskPaneControlFactory) As Boolean
        ' If base creation fails, the icon is left alone and False is returned.
        If MyBase.CreateTaskPaneControls(factory) Then
            ' An icon already set is kept; only a missing one gets the default wizard icon.
            If Icon Is Nothing Then
                Icon = My.Resources.DefaultInvokeWizardTaskPaneIcon.ToBitmap()
            End If
            Return True
        Else
            Return False
        End If
    End Function

#End Region

End Class
