' Shows one data overview definition as an MDI child window by hosting a single
' DataOverviewControl that fills the form, and forwards most interface members to that control.
' ShowDataOverview is the entry point: it readies the definition, builds the form, numbers the
' title when a window for the same definition is already open, attaches the form to the main form
' and loads data. The form also answers document commands, of which only Reload is available. The
' definition's hint decides whether "close all windows" closes it. Members that forward to the
' control assume the form was built with a definition, because the parameterless constructor never
' creates the control.
Imports System.Windows.Forms

Imports MiraRex.ApplicationCreator.DataOverview
Imports MiraRex.ApplicationCreator.WinForms.Hints
Imports MiraRex.WinForms.StandardForms
Imports MiraRex.Utilities
Imports MiraRex.Utilities.Collections

Public Class DataOverviewForm
    Inherits PersistentAppearanceForm
    Implements IDataOverviewUserInterfaceConnector
    Implements IDataDocument
    Implements ICloseAllWindowsVeto

    ''' <summary>
    ''' The hosted control is set only by the definition constructor, and every forwarding member
    ''' reads it.
    ''' </summary>
    Private myDataOverviewControl As DataOverviewControl

    ''' <summary>
    ''' This counter is shared by all instances and holds the last number used as a title suffix by
    ''' ShowDataOverview.
    ''' </summary>
    Private Shared highestFormNumber As Integer

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> Public Sub New(ByVal definition As DataOverviewDefinitionBase, ByVal initialFilterFieldValues As IdentifierNameValuePairCollection)
        ' Both arguments are checked before InitializeComponent, so a bad call builds no window.
        If definition Is Nothing Then Throw New System.ArgumentNullException("definition")
        If initialFilterFieldValues Is Nothing Then Throw New System.ArgumentNullException("initialFilterFieldValues")

        Me.InitializeComponent()

        Me.Definition = definition

        Me.myDataOverviewControl = New DataOverviewControl(definition, initialFilterFieldValues, True)
        ' Docking with Fill and adding to Controls makes the overview the form's whole content.
        Me.myDataOverviewControl.Dock = DockStyle.Fill
        Me.Controls.Add(Me.myDataOverviewControl)

        Me.Text = definition.FriendlyName

        ' The icon comes from the first DataOverviewDefinitionHint, if there is one; otherwise the
        ' designer's icon stays.
        Dim HintOrNothing As DataOverviewDefinitionHint = definition.Hints.FindFirst(Of DataOverviewDefinitionHint)()
        If HintOrNothing IsNot Nothing Then Me.Icon = HintOrNothing.Icon
    End Sub

    Public ReadOnly Property Definition As DataOverviewDefinitionBase

    Protected Overrides ReadOnly Property PersistedAppearanceKey As String
        Get
            ' The key holds the definition's Name, so every window for the same definition shares
            ' one persisted appearance entry.
            Return "DataOverviewForm " + Me.Definition.Name + " Appearance"
        End Get
    End Property

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> Public Shared Sub ShowDataOverview(ByVal definition As DataOverviewDefinitionBase, ByVal initialFilterFieldValues As IdentifierNameValuePairCollection)
        If definition Is Nothing Then Throw New System.ArgumentNullException("definition")
        If initialFilterFieldValues Is Nothing Then Throw New System.ArgumentNullException("initialFilterFieldValues")

        ' The definition is readied before the form is constructed, because its control is built
        ' from the definition.
        definition.EnsureDefinitionIsReady()

        Dim NewEditor As New DataOverviewForm(definition, initialFilterFieldValues)

        Dim SameEditorExists As Boolean
        ' Duplicates are found by matching the definition Name among the main form's MDI children.
        ' The new form is not a child yet, so it never matches itself.
        With ApplicationCompleter.DefaultApplicationCompleter.MainForm
            For Each Child As Form In .MdiChildren
                Dim DataEditorForm As DataOverviewForm = TryCast(Child, DataOverviewForm)
                If DataEditorForm IsNot Nothing AndAlso definition.Name = DataEditorForm.Definition.Name Then
                    SameEditorExists = True
                    Exit For
                End If
            Next Child
        End With

        ' Example: opening "Orders" with no "Orders" window open adds no suffix and keeps the
        ' counter (at least 1). Opening it again gives "Orders (2)", then "Orders (3)". The counter
        ' is shared and never goes down, so its numbers keep rising across definitions.
        If SameEditorExists Then
            highestFormNumber += 1
            With NewEditor
                .Text += " (" + highestFormNumber.ToString + ")"
            End With
        Else
            highestFormNumber = System.Math.Max(highestFormNumber, 1)
        End If

        ' The window becomes an MDI child and is shown, and only then loads data with force True
        ' and without resetting last-row re-identification.
        NewEditor.MdiParent = ApplicationCompleter.DefaultApplicationCompleter.MainForm
        NewEditor.Show()
        NewEditor.ReloadData(True, False)
    End Sub

    Public Event AvailableCommandsChanged(ByVal sender As Object, ByVal e As EventArgs) Implements IDataDocument.AvailableCommandsChanged

    Public ReadOnly Property CommandAvailable(ByVal command As IDataDocument.DataDocumentCommand) As Boolean Implements IDataDocument.CommandAvailable
        Get
            ' Only Reload is reported available, which matches PerformCommand returning False for
            ' every other command.
            Select Case command
                Case IDataDocument.DataDocumentCommand.Reload
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

    Public Function PerformCommand(ByVal command As IDataDocument.DataDocumentCommand, ByVal askUserFirst As Boolean) As Boolean Implements IDataDocument.PerformCommand
        Select Case command
            Case IDataDocument.DataDocumentCommand.Reload
                ' Reference data is reloaded first, then the rows are reloaded with force True,
                ' the same way ShowDataOverview does.
                Me.ReloadReferenceData()
                Me.ReloadData(True, False)
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public ReadOnly Property CanCopyToClipboard() As Boolean Implements IDataOverviewUserInterfaceConnector.CanCopyToClipboard
        Get
            Return Me.myDataOverviewControl.CanCopyToClipboard
        End Get
    End Property

    Public Sub CopyDataToClipboard() Implements IDataOverviewUserInterfaceConnector.CopyDataToClipboard
        ' Copying does nothing when the control reports it cannot copy, so callers need not check
        ' CanCopyToClipboard first.
        If Me.myDataOverviewControl.CanCopyToClipboard Then
            Me.myDataOverviewControl.CopyDataToClipboard()
        End If
    End Sub

    Public Sub ReloadData(ByVal force As Boolean, ByVal resetLastRowReIdentification As Boolean) Implements IDataOverviewUserInterfaceConnector.ReloadData
        Me.myDataOverviewControl.ReloadData(force, resetLastRowReIdentification)
    End Sub

    Public Sub SetFocusToFirstFilterField() Implements IDataOverviewUserInterfaceConnector.SetFocusToFirstFilterField
        Me.myDataOverviewControl.SetFocusToFirstFilterField()
    End Sub

    Public Sub SetFocusToFilterField(ByVal filterField As Field) Implements IDataOverviewUserInterfaceConnector.SetFocusToFilterField
        Me.myDataOverviewControl.SetFocusToFilterField(filterField)
    End Sub

    Public Sub EnableFilterField(ByVal filterField As Field, ByVal enable As Boolean) Implements IDataOverviewUserInterfaceConnector.EnableFilterField
        Me.myDataOverviewControl.EnableFilterField(filterField, enable)
    End Sub

    Public Function QueryWarning(ByVal message As String) As Boolean Implements IDataOverviewUserInterfaceConnector.QueryWarning
        Return Me.myDataOverviewControl.QueryWarning(message)
    End Function

    Public Function QueryYesNoCancelMessage(ByVal message As String) As YesNoCancelValue Implements IDataOverviewUserInterfaceConnector.QueryYesNoCancelMessage
        Return Me.myDataOverviewControl.QueryYesNoCancelMessage(message)
    End Function

    ''' <summary>
    ''' This one method serves as ReloadReferenceData for both interfaces.
    ''' </summary>
    Public Sub ReloadReferenceData() Implements IDataOverviewUserInterfaceConnector.ReloadReferenceData, IDataDocument.ReloadReferenceData
        Me.myDataOverviewControl.ReloadReferenceData()
    End Sub

    Public Property ReloadDataEnabled() As Boolean Implements IDataOverviewUserInterfaceConnector.ReloadDataEnabled
        Get
            Return Me.myDataOverviewControl.ReloadDataEnabled
        End Get
        Set(ByVal value As Boolean)
            Me.myDataOverviewControl.ReloadDataEnabled = value
        End Set
    End Property

    Public ReadOnly Property ShouldCloseOnCloseAllWindows() As Boolean Implements ICloseAllWindowsVeto.ShouldCloseOnCloseAllWindows
        Get
            'Return False if the definition tells us so

            Dim DataOverviewDefinitionHint As DataOverviewDefinitionHint = Me.myDataOverviewControl.Definition.Hints.FindFirst(Of DataOverviewDefinitionHint)()
            ' Without a hint the window closes along with the others; with a hint, the hint's flag
            ' decides.
            If DataOverviewDefinitionHint Is Nothing Then
                Return True
            Else
                Return DataOverviewDefinitionHint.ShouldCloseOnCloseAllWindows
            End If
        End Get
    End Property
End Class
