Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.WinForms.StandardForms
Imports MiraRex.WinForms.Controls

''' <summary>
''' Base class for wizard step controls. Once the control has a parent, it assigns keyboard
''' shortcuts to labelled controls.
''' </summary>
Public MustInherit Class WizardStepControlWithShortcutGeneratorBase
    Inherits UserControl
    Implements IWizardStepControl

    ''' <summary>
    ''' Gibt den <see cref="WizardStepBase">WizardStep</see> an, an welchen die aktuelle Control gebunden ist bzw. setzt diesen.
    ''' </summary>
    ''' <value>Der <see cref="WizardStepBase">WizardStep</see> an den die Control gebunden ist.
    ''' Ist die Control an keinen Step gebunden, muss der Wert Nothing sein.</value>
    Public MustOverride Property WizardStep() As WizardStepBase Implements IWizardStepControl.WizardStep

    ''' <summary>
    ''' Wird nach der Initialisierung des Wizards vom Hosting-Wizard aufgerufen,
    ''' um Aktionen in der WizardControl auszuführen, die erst nach einem bestimmten
    ''' Zustand des Wizard durchgeführt werden können.
    ''' </summary>
    Public MustOverride Sub CompleteInitialization() Implements WinForms.IWizardStepControl.CompleteInitialization

    Protected Sub New()
        MyBase.New()

        ' Die Shortcuts werden erst erzeugt, wenn der Parent
        ' bekannt ist, siehe ParentChanged.
    End Sub

#Region "Shortcuts"
    ''' <summary>
    ''' Every child is searched recursively, so nested containers are covered. Only a
    ''' FullSelectLabel, Button, CheckBox or RadioButton with non-empty Text gets a shortcut.
    ''' </summary>
    Private Sub AddControlsToShortcutGenerator(ByVal control As Control)
        Dim childControl As Control
        ' Alle untergeordneten Control für den ShortcutGenerator merken.
        For Each childControl In control.Controls
            If Not String.IsNullOrEmpty(childControl.Text) AndAlso _
                (TypeOf childControl Is FullSelectLabel OrElse _
                TypeOf childControl Is Button OrElse TypeOf childControl Is CheckBox OrElse _
                TypeOf childControl Is RadioButton) Then myShortcutGenerator.Add(childControl)
            ' Für Container werden auch die untergeordneten Control berücksichtigt.
            AddControlsToShortcutGenerator(childControl)
        Next
    End Sub

    Private myShortcutGenerator As ShortcutGenerator = New ShortcutGenerator

    ''' <summary>
    ''' Generiert die Shortcuts.
    ''' </summary>
    Private Sub GenerateShortcuts()
        ' Controls are collected and forbidden characters are set before the search starts, so the
        ' search sees both.
        AddControlsToShortcutGenerator(Me)
        ' Folgende Zeichen werden in BasicData belegt.
        ' Z, W und F
        myShortcutGenerator.ForbiddenCharacters.UnionWith(New Char() {"Z"c, "W"c, "F"c})

        ' Start the search to find the best keyboard shortcut for each control
        myShortcutGenerator.StartFindingShortcuts()
    End Sub

    ''' <summary>
    ''' This runs on every parent change to a non-Nothing parent. Removing the control from its
    ''' parent generates nothing.
    ''' </summary>
    Private Sub WizardStepControlWithShortcutGeneratorBase_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ParentChanged
        ' Generiere Shortcuts erst, wenn der Parent bekannt ist.
        If Not Parent Is Nothing Then GenerateShortcuts()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The base dispose runs first; a running shortcut search is aborted afterwards.
        MyBase.Dispose(disposing)

        ' Only release managed resources.
        If disposing AndAlso Not myShortcutGenerator Is Nothing Then
            ' Abort running shortcut generation process
            myShortcutGenerator.AbortFindingShortcuts()

            ' Clearing the field makes a second Dispose skip the abort.
            myShortcutGenerator = Nothing
        End If
    End Sub
#End Region

End Class
