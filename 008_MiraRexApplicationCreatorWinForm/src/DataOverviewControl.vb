' Presents a data overview definition as a filter entry area above a query result grid, with a row
' of command buttons and an optional "Extras" menu below. Initialize binds the definition to the
' controls: it builds the filter entry fields and command controls, loads the starting filter
' values, and only then enables querying and notifies the definition. Editing a filter writes the
' value back into the definition and restarts CtlTimer. The timer tick rebuilds the query and runs
' it only when its serialized text changed. Selecting a grid row re-evaluates each command's
' CanExecute, and those row arguments are what clicks and double-clicks execute with.
Imports MiraRex.ApplicationCreator.AdHocAnalysis
Imports MiraRex.ApplicationCreator.DataOverview
Imports MiraRex.ApplicationCreator.WinForms.Hints
Imports MiraRex.Utilities
Imports MiraRex.Utilities.Collections
Imports MiraRex.WinForms.StandardForms

Public Class DataOverviewControl
  Inherits UserControl
  Implements IDataOverviewUserInterfaceConnector

  ''' <summary>
  ''' Must run before the control is used; the parameterized constructor calls it, but a control
  ''' built with the parameterless constructor needs an explicit call. The order matters: entry
  ''' fields are added before CreateEntryControls, values are assigned after it, ValueChanged
  ''' handlers are attached after that, and myQueryEnabled is set last, so filling the initial
  ''' values cannot start the reload timer.
  ''' </summary>
  <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
  Public Sub Initialize(definition As DataOverviewDefinitionBase, _
                        friendlyName As String, _
                        description As String, _
                        initialFilterFieldValues As IdentifierNameValuePairCollection, _
                        showCommands As Boolean)

    If definition Is Nothing Then Throw New ArgumentNullException("definition")
    If initialFilterFieldValues Is Nothing Then Throw New ArgumentNullException("initialFilterFieldValues")

    myDefinition = definition
    ' The definition is readied before any of its fields, commands or hints are read below.
    myDefinition.EnsureDefinitionIsReady()
    MyBase.Text = friendlyName
    CtlFieldEntry.Description = description
    CtlQueryExecution.AllowCustomPrecedingOrderByExpression = definition.AllowCustomPrecedingOrderByExpression

    ' The hint is optional; without one the grid keeps its own settings for sizing, browsing,
    ' context menus and row selection.
    Dim dataOverviewHint = definition.Hints.FindFirst(Of DataOverviewDefinitionHint)()
    If dataOverviewHint IsNot Nothing Then
      CtlQueryExecution.ColumnAutoSizeStyle = dataOverviewHint.ColumnAutoSizeStyle
      CtlQueryExecution.EnableBrowsing = dataOverviewHint.EnableBrowsing
      CtlQueryExecution.EnableContextMenus = dataOverviewHint.EnableContextMenus
      CtlQueryExecution.SelectFullRowsOnly = dataOverviewHint.SelectFullRowsOnly
      CtlQueryExecution.SelectFullRowDefaultContextMenuField = dataOverviewHint.SelectFullRowDefaultContextMenuField
    End If

    For Each filterField In myDefinition.FilterFields
      ' A filter is editable when its field is marked Editable, or when the definition asks for
      ' read-only filter fields to be shown as editable.
      CtlFieldEntry.EntryFields.Add(filterField.Field, filterField.Field.UserInterface = Field.UserInterfaceOption.Editable Or myDefinition.ShowReadOnlyFilterFieldsAsEditable)
    Next filterField

    If showCommands Then
      CtlCommandTableLayoutPanel.SuspendLayout()
      Dim importantCommands = myDefinition.Commands.Where(Function(command) command.IsImportant).ToList
      Dim nonImportantCommands = myDefinition.Commands.Where(Function(command) Not command.IsImportant).ToList
      ' One column per important command plus one shared column for the menu of other commands.
      ' For example, 3 important and 2 other commands give 4 columns.
      CtlCommandTableLayoutPanel.ColumnCount = importantCommands.Count + IIf(nonImportantCommands.Count > 0, 1, 0)
      ' With a scaling factor of 1.5 the buttons are 60 pixels high.
      Dim buttonHeight = CInt(40 * VisualStyleForm.FormScalingFactor)
      Dim columnIndex As Integer
      For Each command As IDataOverviewCommand In importantCommands
        Dim button As New Button
        button.Tag = command
        If command.WillOpenForm Then
          button.Text = command.FriendlyName & "..."
        Else
          button.Text = command.FriendlyName
        End If
        button.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right Or AnchorStyles.Bottom ' For table layout panel
        button.Height = buttonHeight
        button.AutoSize = True
        button.AutoSizeMode = AutoSizeMode.GrowOnly
        button.Margin = New Padding(3)
        ' Buttons start disabled; EnableDisableCommands turns them on once a query has run or a
        ' row is selected.
        button.Enabled = False

        Dim imageHint As DataOverviewCommandImageHint = command.Hints.FindFirst(Of DataOverviewCommandImageHint)()
        If imageHint IsNot Nothing Then
          ' The image is two thirds of the button height with integer division, so a 60 pixel
          ' button gets a 40 pixel image.
          button.Image = imageHint.GetScaledImage(button.Height * 2 \ 3)
          button.ImageAlign = ContentAlignment.MiddleCenter
          button.TextAlign = ContentAlignment.MiddleCenter
          button.TextImageRelation = TextImageRelation.ImageBeforeText
          Debug.Assert(button.FlatStyle <> FlatStyle.System)
        End If

        AddHandler button.Click, AddressOf CommandButtonClickedHandler
        ' Every column gets the same percentage, so the columns share the panel width equally. The
        ' divisor is the total number of commands, not the column count, but the result is the
        ' same for each column.
        Dim newColumnStyle As New ColumnStyle(SizeType.Percent, 100.0F / myDefinition.Commands.Count)
        ' Column styles that already exist in the panel are overwritten, and missing ones are
        ' appended, so columnIndex always has a style.
        If CtlCommandTableLayoutPanel.ColumnStyles.Count > columnIndex Then
          CtlCommandTableLayoutPanel.ColumnStyles.Item(columnIndex) = newColumnStyle
        Else
          CtlCommandTableLayoutPanel.ColumnStyles.Add(newColumnStyle)
        End If
        CtlCommandTableLayoutPanel.Controls.Add(button)
        CtlCommandTableLayoutPanel.SetColumn(button, columnIndex)
        CtlToolTip.SetToolTip(button, command.Description)
        ' Registering the button lets the shortcut generator give it a keyboard shortcut when
        ' StartFindingShortcuts runs after all controls exist.
        CtlFieldEntry.ShortcutGenerator.Add(button)
        columnIndex += 1
      Next command
      If nonImportantCommands.Count > 0 Then
        Dim menu As New MiraRex.WinForms.Controls.ButtonMenu
        menu.Text = "↓ Extras"
        menu.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right Or AnchorStyles.Bottom ' For table layout panel
        menu.Height = buttonHeight
        menu.AutoSize = True
        menu.AutoSizeMode = AutoSizeMode.GrowOnly
        menu.Margin = New Padding(3)

        ' Commands not marked important each become a disabled menu item whose Tag holds the
        ' command, for EnableDisableCommands and the click handler.
        For Each command As IDataOverviewCommand In nonImportantCommands
          Dim menuItem As New ToolStripMenuItem
          If command.WillOpenForm Then
            menuItem.Text = command.FriendlyName & "..."
          Else
            menuItem.Text = command.FriendlyName
          End If
          menuItem.Enabled = False
          menuItem.Name = command.Name
          menuItem.Tag = command

          Dim imageHint As DataOverviewCommandImageHint = command.Hints.FindFirst(Of DataOverviewCommandImageHint)()
          ' Menu items use the hint's image unscaled, unlike buttons, which get a height-based
          ' scaled copy.
          If imageHint IsNot Nothing Then menuItem.Image = imageHint.Image

          AddHandler menuItem.Click, AddressOf CommandMenuItemClickedHandler
          menu.MenuItems.Add(menuItem)
        Next command

        Dim newColumnStyle As New ColumnStyle(SizeType.Percent, 100.0F / myDefinition.Commands.Count)
        If CtlCommandTableLayoutPanel.ColumnStyles.Count > columnIndex Then
          CtlCommandTableLayoutPanel.ColumnStyles.Item(columnIndex) = newColumnStyle
        Else
          CtlCommandTableLayoutPanel.ColumnStyles.Add(newColumnStyle)
        End If
        CtlCommandTableLayoutPanel.Controls.Add(menu)
        CtlCommandTableLayoutPanel.SetColumn(menu, columnIndex)
        CtlFieldEntry.ShortcutGenerator.Add(menu)
      End If
      CtlCommandTableLayoutPanel.ResumeLayout()
    End If

    ' Entry controls are created only after every filter field has been added to EntryFields, and
    ' FieldValue can be set only after this call.
    CtlFieldEntry.CreateEntryControls(ControlUsage.UnboundDialog)

    ' A value supplied by the caller under the field's name wins over the value already stored in
    ' the definition.
    For Each filterField In definition.FilterFields
      If initialFilterFieldValues.Contains(filterField.Field.Name) Then
        CtlFieldEntry.FieldValue(filterField.Field) = initialFilterFieldValues.Item(filterField.Field.Name).Value
      Else
        CtlFieldEntry.FieldValue(filterField.Field) = filterField.Value
      End If
    Next filterField

    For Each filterField In definition.FilterFields
      ' Attached after the initial values are set, so definition changes made later by code are
      ' reflected in the entry controls through FilterFieldValueChangedHandler.
      AddHandler filterField.ValueChanged, AddressOf FilterFieldValueChangedHandler
    Next filterField

    VisualStyleForm.ScaleFonts(CtlQueryExecution, False)
    VisualStyleForm.ScaleSizeForUser(CtlCommandTableLayoutPanel)
    VisualStyleForm.ScaleFonts(CtlCommandTableLayoutPanel, False)

    CtlFieldEntry.ShortcutGenerator.StartFindingShortcuts()

    ' From here on, DatabaseValueChanged may start the reload timer.
    myQueryEnabled = True
    definition.NotifyUserInterfaceConnectorIsInitialized()
  End Sub

  Public ReadOnly Property Definition() As DataOverviewDefinitionBase
    Get
      Return myDefinition
    End Get
  End Property

  Public ReadOnly Property LastSelectedRowArgs() As DataOverviewCommandArgs
    Get
      Return myLastSelectedRowArgs
    End Get
  End Property

  Public ReadOnly Property CanCopyToClipboard() As Boolean Implements IDataOverviewUserInterfaceConnector.CanCopyToClipboard
    Get
      Return CtlQueryExecution.CanCopy
    End Get
  End Property

  Public Sub CopyDataToClipboard() Implements IDataOverviewUserInterfaceConnector.CopyDataToClipboard
    If CtlQueryExecution.CanCopy Then CtlQueryExecution.CopyToClipboard()
  End Sub

  ''' <summary>
  ''' Rebuilds the query from the current filter values and compares its serialized text ordinally
  ''' with the last executed one. Unless force is True, an unchanged query is not run again. After a
  ''' run, commands are re-evaluated with no row, so commands that need a selection stay disabled
  ''' until SelectedDataFieldChanged supplies one.
  ''' </summary>
  Public Sub ReloadData(force As Boolean, _
                        resetLastRowReIdentification As Boolean) _
    Implements IDataOverviewUserInterfaceConnector.ReloadData

    ' When reloading is disabled nothing is built or stored, so the next enabled call still
    ' compares against the last query that actually ran.
    If Me.ReloadDataEnabled Then
      Dim query = myDefinition.CreateQuery
      Dim serializedQuery = query.Serialize
      If force OrElse String.CompareOrdinal(serializedQuery, myLastExecutedSerializedQuery) <> 0 Then
        myLastExecutedSerializedQuery = serializedQuery
        CtlQueryExecution.QueryDefinition = query
        If resetLastRowReIdentification Then CtlQueryExecution.ResetLastRowReIdentification()
        CtlQueryExecution.Execute()
        EnableDisableCommands(Nothing, Nothing)
      End If
    End If
  End Sub

  Public Sub SetFocusToFirstFilterField() Implements IDataOverviewUserInterfaceConnector.SetFocusToFirstFilterField
    If CtlFieldEntry.EntryFields.Count > 0 Then
      SetFocusToFilterField(CtlFieldEntry.EntryFields(0).Field)
    End If
  End Sub

  Public Sub SetFocusToFilterField(filterField As Field) Implements IDataOverviewUserInterfaceConnector.SetFocusToFilterField
    Dim control = CtlFieldEntry.EntryControl(filterField)
    If control IsNot Nothing Then control.Focus()
  End Sub

  Public Function QueryWarning(message As String) As Boolean Implements IDataOverviewUserInterfaceConnector.QueryWarning
    If String.IsNullOrEmpty(message) Then Throw New ArgumentNullException("message")
    ' Returns True only when the user picks OK; Cancel or closing the box gives False.
    Return MessageBox.Show(Me, message, myDefinition.FriendlyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.OK
  End Function

  Public Function QueryYesNoCancelMessage(message As String) As YesNoCancelValue Implements IDataOverviewUserInterfaceConnector.QueryYesNoCancelMessage
    If String.IsNullOrEmpty(message) Then Throw New ArgumentNullException("message")
    ' Button1 (Yes) is the default answer.
    Select Case MessageBox.Show(Me, message, myDefinition.FriendlyName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
      Case Windows.Forms.DialogResult.Yes
        Return YesNoCancelValue.Yes
      Case Windows.Forms.DialogResult.No
        Return YesNoCancelValue.No
      Case DialogResult.Cancel
        Return YesNoCancelValue.Cancel
    End Select
  End Function

  Public Sub ReloadReferenceData() Implements IDataOverviewUserInterfaceConnector.ReloadReferenceData
    CtlFieldEntry.ReloadReferenceData()
  End Sub

  Public Sub EnableFilterField(filterField As Field, _
                               enable As Boolean) Implements IDataOverviewUserInterfaceConnector.EnableFilterField
    If filterField Is Nothing Then Throw New ArgumentNullException("filterField")
    Dim control = CtlFieldEntry.EntryControl(filterField)
    If control IsNot Nothing Then control.Enabled = enable
  End Sub

#Region "Member variables"

  ''' <summary>
  ''' Set on every grid selection change and read by ExecuteCommand. It stays Nothing until the
  ''' first selection.
  ''' </summary>
  Private myLastSelectedRowArgs As DataOverviewCommandArgs
  Private myQueryEnabled As Boolean
  ''' <summary>
  ''' Serialized form of the last executed query, used by ReloadData to skip unchanged queries.
  ''' </summary>
  Private myLastExecutedSerializedQuery As String = String.Empty
  ''' <summary>
  ''' Drag state for the CtlSplit strip: whether a left-button drag is in progress and the mouse Y
  ''' within the strip when it started.
  ''' </summary>
  Private myIsInSplitDrag As Boolean
  Private mySplitMouseYStart As Integer

#End Region

#Region "Event handlers"

  ''' <summary>
  ''' The definition raises this to find its user interface; because myDefinition is WithEvents, the
  ''' handler is live once Initialize assigns it.
  ''' </summary>
  Private Sub myDefinition_QueryUserInterfaceConnector(sender As Object,
                                                       e As DataOverviewQueryUserInterfaceConnectorEventArgs) _
  Handles myDefinition.QueryUserInterfaceConnector

    e.UserInterfaceConnector = Me
  End Sub

  Private Sub CommandButtonClickedHandler(sender As Object, _
                                          e As EventArgs)
    ' The Tag was set to the command in Initialize.
    Dim command As IDataOverviewCommand = DirectCast(DirectCast(sender, Button).Tag, IDataOverviewCommand)
    ExecuteCommand(command)
  End Sub

  Private Sub CommandMenuItemClickedHandler(sender As Object, _
                                            e As EventArgs)
    Dim command As IDataOverviewCommand = DirectCast(DirectCast(sender, ToolStripMenuItem).Tag, IDataOverviewCommand)
    ExecuteCommand(command)
  End Sub

  Private Sub FilterFieldValueChangedHandler(sender As Object, _
                                             e As EventArgs)
    ' Sender is the definition's filter field whose value changed, possibly from code rather than
    ' from the user.
    With DirectCast(sender, FieldValuePair)
      CtlFieldEntry.FieldValue(.Field) = .Value ' The DatabaseValueChanged event of the entry control is raised, which updates our definition collection
    End With
  End Sub

  Private Sub CtlQueryExecution_SelectedDataFieldChanged(sender As Object,
                                                         e As AdHocAnalysisQueryExecutionControl.SelectedDataFieldChangedEventArgs) _
  Handles CtlQueryExecution.SelectedDataFieldChanged
    ' Kept so that later command clicks run against the row that was selected.
    myLastSelectedRowArgs = New DataOverviewCommandArgs(myDefinition, CtlQueryExecution.QueryDefinition, e.UnformattedRow, e.FormattedRow, Me)
    EnableDisableCommands(e.UnformattedRow, e.FormattedRow)
  End Sub

  Private Sub CtlFieldEntry_DatabaseValueChanged(sender As Object,
                                                 e As FieldEntry.DatabaseValueChangedEventArgs) _
  Handles CtlFieldEntry.DatabaseValueChanged

    myDefinition.FilterFields(e.EntryField.Field).Value = e.DataControl.DatabaseValue ' Will empty the unformatted and formatted rows through the ValueChanged event handler

    ' Restarting the timer on every change delays the reload: several quick edits lead to one
    ' query when the timer finally ticks.
    If myQueryEnabled AndAlso Me.ReloadDataEnabled Then
      ' Query for filter fields with auto query enabled reexecute the query delayed at the timer tick event
      CtlTimer.Enabled = False ' Restart the timer
      CtlTimer.Enabled = True
    End If
  End Sub

  Private Sub CtlTimer_Tick(sender As Object, _
                            e As EventArgs) _
  Handles CtlTimer.Tick
    ' Stopped first so each restart gives exactly one tick.
    CtlTimer.Enabled = False
    ' Not forced, so a change that leaves the serialized query unchanged does not re-run it.
    ReloadData(False, False)
  End Sub

  Private Sub CtlSplit_MouseDown(sender As Object, _
                                 e As System.Windows.Forms.MouseEventArgs) _
    Handles CtlSplit.MouseDown
    ' Starting a left-button drag turns the filter row's size from automatic into a fixed pixel
    ' height that MouseMove can adjust. The field entry's maximum size is lifted to the whole
    ' panel so it can grow during the drag.
    If e.Button = MouseButtons.Left Then
      If FieldEntryRowStyle.SizeType = SizeType.AutoSize Then
        ' Using SizeType.Percent is not possible as we are having two Rows with grows
        FieldEntryRowStyle.SizeType = SizeType.Absolute
      End If
      CtlFieldEntry.MaximumSize = CtlMainTableLayoutPanel.Size
      myIsInSplitDrag = True
      CtlSplit.BackColor = SystemColors.ControlDark
      mySplitMouseYStart = e.Y
      ' If the scroll bar is visible, we get a NEGATIVE Y position changed event
      If CtlFieldEntry.AutoScrollPosition.Y <> 0 Then CtlFieldEntry.AutoScrollPosition = Point.Empty
    End If
  End Sub

  Private Sub CtlSplit_MouseUp(sender As Object, _
                               e As System.Windows.Forms.MouseEventArgs) _
    Handles CtlSplit.MouseUp
    If myIsInSplitDrag AndAlso e.Button = MouseButtons.Left Then
      myIsInSplitDrag = False
      CtlSplit.BackColor = SystemColors.Control
    End If
  End Sub

  Private Sub CtlSplit_MouseMove(sender As Object, _
                                 e As System.Windows.Forms.MouseEventArgs) _
    Handles CtlSplit.MouseMove
    If myIsInSplitDrag Then
      ' Adds the vertical distance from the press point; pressing at Y 3 and moving to Y 13 grows
      ' the filter row by 10 pixels, clamped by the FieldEntryRowHeight setter.
      FieldEntryRowHeight += e.Y - mySplitMouseYStart
    End If
  End Sub

  Private Sub CtlSplit_MouseDoubleClick(sender As Object, _
                                        e As System.Windows.Forms.MouseEventArgs) _
    Handles CtlSplit.MouseDoubleClick
    If e.Button = MouseButtons.Left Then
      ' A double-click returns the filter row to automatic sizing and restores the three-fifths
      ' height cap.
      FieldEntryRowStyle.SizeType = SizeType.AutoSize
      SetTableRowHeight()
    End If
  End Sub

  Private Sub CtlQueryExecution_DataDoubleClicked(sender As Object, _
                                                  e As EventArgs) _
  Handles CtlQueryExecution.DataDoubleClicked
    ' Double-clicking grid data runs the definition's default command, if there is one.
    ExecuteDefaultCommand()
  End Sub

#End Region

#Region ".ctor"

  Public Sub New()
    MyBase.New()
    InitializeComponent()
  End Sub

  Public Sub New(definition As DataOverviewDefinitionBase, _
                 initialFilterFieldValues As IdentifierNameValuePairCollection, _
                 showCommands As Boolean)

    MyBase.New()
    InitializeComponent()
    ' The friendly name and description come from the definition itself.
    Me.Initialize(definition, definition.FriendlyName, definition.Description, initialFilterFieldValues, showCommands)
  End Sub

#End Region

#Region "Methods"

  ''' <summary>
  ''' Builds one argument set for the given rows, which may be Nothing, and sets each command
  ''' control's Enabled from its command's CanExecute. For the Extras menu, each item is set from
  ''' its own command instead.
  ''' </summary>
  Private Sub EnableDisableCommands(unformattedRow As DataRow, _
                                    formattedRow As DataRow)
    Dim args As New DataOverviewCommandArgs(myDefinition, CtlQueryExecution.QueryDefinition, unformattedRow, formattedRow, Me)
    For Each control As Button In CtlCommandTableLayoutPanel.Controls
      Dim button = TryCast(control, MiraRex.WinForms.Controls.ButtonMenu)
      If button Is Nothing Then
        control.Enabled = DirectCast(control.Tag, IDataOverviewCommand).CanExecute(args)
      Else
        For Each menuItem As ToolStripMenuItem In button.MenuItems
          menuItem.Enabled = DirectCast(menuItem.Tag, IDataOverviewCommand).CanExecute(args)
        Next menuItem
      End If
    Next control
  End Sub

  Private Sub ExecuteCommand(command As IDataOverviewCommand)
    ' If the last selected row event has happened before the click, we will find the information we need
    ' Otherwise, execute the command with the selection removed: This means that commands that require a selection
    ' will not be allowed to run and commands without a selection requirement will work.
    If myLastSelectedRowArgs Is Nothing Then
      ' Selection already removed
      Dim args As New DataOverviewCommandArgs(myDefinition, CtlQueryExecution.QueryDefinition, Nothing, Nothing, Me)
      ' CanExecute is checked again at click time because the selection or filters may have
      ' changed since the controls were last enabled.
      If command.CanExecute(args) Then command.Execute(args)
    Else
      If command.CanExecute(myLastSelectedRowArgs) Then command.Execute(myLastSelectedRowArgs)
    End If
  End Sub

  Private Sub ExecuteDefaultCommand()
    ' The default command runs only if the command panel holds controls; with showCommands False,
    ' Initialize adds none, so double-clicks do nothing.
    If CtlCommandTableLayoutPanel.Controls.Count > 0 AndAlso myDefinition.DefaultCommand IsNot Nothing Then
      ExecuteCommand(myDefinition.DefaultCommand)
    End If
  End Sub

#End Region

#Region "Scaling"

  ''' <summary>
  ''' Row 0 of the main table holds the filter entry area that the splitter resizes.
  ''' </summary>
  Private ReadOnly Property FieldEntryRowStyle() As RowStyle
    Get
      Return CtlMainTableLayoutPanel.RowStyles.Item(0)
    End Get
  End Property

  ''' <summary>
  ''' The setter clamps the height to between 0 and the main panel's height; with a 400 pixel panel,
  ''' 450 becomes 400 and -20 becomes 0.
  ''' </summary>
  Private Property FieldEntryRowHeight() As Integer
    Get
      Return CInt(FieldEntryRowStyle.Height)
    End Get
    Set(value As Integer)
      If value < 0 Then
        value = 0
      ElseIf value > CtlMainTableLayoutPanel.Height Then
        value = CtlMainTableLayoutPanel.Height
      End If
      FieldEntryRowStyle.Height = value
    End Set
  End Property

  ''' <summary>
  ''' Caps the filter entry at three fifths of the combined entry and grid height; 200 plus 300
  ''' pixels gives a 300 pixel cap.
  ''' </summary>
  Private Sub SetTableRowHeight()
    CtlFieldEntry.MaximumSize = New Size(CtlMainTableLayoutPanel.Width, _
                                         (CtlFieldEntry.Height + CtlQueryExecution.Height) * 3 \ 5)
  End Sub

  Private Sub DataOverviewControl_SizeChanged(sender As Object, _
                                              e As EventArgs) Handles MyBase.SizeChanged
    SetTableRowHeight()
  End Sub

#End Region

#Region "Shortcuts"

  Protected Overrides Function ProcessCmdKey(ByRef msg As Message, _
                                             keyData As Keys) As Boolean
    ' Ctrl with Down, Up, PageDown or PageUp moves the grid selection even while focus is in a
    ' filter field; all other keys get normal processing.
    If keyData = (Keys.Control Or Keys.Down) Then
      CtlQueryExecution.SelectNextRow()
      Return True
    ElseIf keyData = (Keys.Control Or Keys.Up) Then
      CtlQueryExecution.SelectPreviousRow()
      Return True
    ElseIf keyData = (Keys.Control Or Keys.PageDown) Then
      CtlQueryExecution.SelectLastRow()
      Return True
    ElseIf keyData = (Keys.Control Or Keys.PageUp) Then
      CtlQueryExecution.SelectFirstRow()
      Return True
    Else
      Return MyBase.ProcessCmdKey(msg, keyData)
    End If
  End Function

#End Region

#Region "Properties"

  ''' <summary>
  ''' When False, ReloadData does nothing and filter edits do not start the reload timer.
  ''' </summary>
  Public Property ReloadDataEnabled As Boolean = True Implements IDataOverviewUserInterfaceConnector.ReloadDataEnabled

  ''' <summary>
  ''' WithEvents is required for the Handles clause on myDefinition_QueryUserInterfaceConnector.
  ''' </summary>
  Private WithEvents myDefinition As DataOverviewDefinitionBase

#End Region

End Class
