' Shows and edits the rows of a data form's first table one at a time through data-bound controls
' built from layout hints, with a row navigator and an optional reorderable list of row
' descriptions beside them. All row movement goes through one cached CurrencyManager: setting its
' Position raises PositionChanged, which HandleNewPrimaryKey answers by refreshing navigator
' state, error icons, edit permissions, business rules and the list, then announcing the new key.
' Validation results from the DataAccessor come back as events that put error icons on controls
' and pick the control to focus. Rows can also be added, deleted, reordered through a sequence
' column, duplicated, merged, located by key or created from dropped files. The main constructor
' needs its steps in order: load data, build controls, then wire the handlers.
Imports Microsoft.VisualBasic.CompilerServices
Imports System.Collections.Specialized
Imports MiraRex.ApplicationCreator.WinForms.Configuration
Imports MiraRex.ApplicationCreator.WinForms.Hints
Imports MiraRex.ApplicationCreator.ReferenceBoxes
Imports MiraRex.Utilities.Collections
Imports MiraRex.WinForms.Controls
Imports MiraRex.WinForms.StandardForms

Public Class TableEditor
  Inherits TableEditorBase
  Implements IPositionedTableEditor

  ''' <summary>
  ''' This constructor passes no data form to the base class and loads no data itself; it only
  ''' builds the components and scales the navigator height.
  ''' </summary>
  Public Sub New()
    MyBase.New()

    'Diese Zeile ist für den Designer erforderlich.
    InitializeComponent()

    'Füge Initialisierungen nach dem Aufruf von InitializeComponent() hinzu.
    Me.ScaleRowNavigatorHeight()
  End Sub

#Region " LoadPrimaryKey Event "

  Public Event LoadPrimaryKey As EventHandler(Of IPositionedTableEditor.LoadPrimaryKeyEventArgs) _
   Implements IPositionedTableEditor.LoadPrimaryKey

  ''' <summary>
  ''' Raised through the interface's OnLoadPrimaryKey and by DisplayRow and DisplayRows when a key
  ''' is missing from a filtered view; handlers decide through Allowed whether that key may be
  ''' loaded.
  ''' </summary>
  Protected Sub OnLoadPrimaryKey(ByVal e As IPositionedTableEditor.LoadPrimaryKeyEventArgs)
    RaiseEvent LoadPrimaryKey(Me, e)
  End Sub

  Private Sub IPositionedTableEditor_OnLoadPrimaryKey( _
      ByVal e As IPositionedTableEditor.LoadPrimaryKeyEventArgs) _
      Implements IPositionedTableEditor.OnLoadPrimaryKey

    Me.OnLoadPrimaryKey(e)
  End Sub

#End Region

#Region " CurrentPrimaryKeyChanged Event "

  Public Event CurrentPrimaryKeyChanged As EventHandler(Of IPositionedTableEditor.CurrentPrimaryKeyChangedEventArgs) _
      Implements IPositionedTableEditor.CurrentPrimaryKeyChanged

  ''' <summary>
  ''' Raised from RaiseOnCurrentPrimaryKeyChanged with CurrentPrimaryKey, which is Guid.Empty when
  ''' no row is current.
  ''' </summary>
  Protected Sub OnCurrentPrimaryKeyChanged( _
      ByVal e As IPositionedTableEditor.CurrentPrimaryKeyChangedEventArgs)
    RaiseEvent CurrentPrimaryKeyChanged(Me, e)
  End Sub

  Private Sub IPositionedTableEditor_OnCurrentPrimaryKeyChanged( _
      ByVal e As IPositionedTableEditor.CurrentPrimaryKeyChangedEventArgs) _
      Implements IPositionedTableEditor.OnCurrentPrimaryKeyChanged

    Me.OnCurrentPrimaryKeyChanged(e)
  End Sub
#End Region

  ''' <summary>
  ''' Multiplies the current height by the form scaling factor, so it must run exactly once per
  ''' instance after InitializeComponent; a second call would scale again. Example: 24 pixels at
  ''' factor 1.25 becomes 30.
  ''' </summary>
  Private Sub ScaleRowNavigatorHeight()
    Me.cRowNavigator.Height = _
        CInt(Me.cRowNavigator.Height * VisualStyleForm.FormScalingFactor)
  End Sub

#Region " Data Display and Interaction "

  ''' <summary>
  ''' Margin in pixels around controls placed by AddControl and inside the layout panel; also added
  ''' to myMaxY below the layout panel.
  ''' </summary>
  Private Const Distance As Integer = 8
  ''' <summary>
  ''' Lower bound for myMaxX once the layout panel is built, so the content width PreferredWidth
  ''' reports is then at least 350 plus the panel offset and border.
  ''' </summary>
  Private Const MinimalWidth As Integer = 350

  ''' <summary>
  ''' Right and bottom extents of the placed content inside cMainPanel; PreferredWidth and
  ''' PreferredHeight derive the editor's size from them, and CreateControls stacks the layout panel
  ''' below myMaxY.
  ''' </summary>
  Private myMaxX, myMaxY As Integer

  'Sammlung von Steuerelementen, die mit Daten belegt werden. Wird beim Anzeigen eines
  'Datensatzes abgefragt.
  Private myErrorProvidingControlsByEditableControl As New _
      Dictionary(Of Control, Control)

  ''' <summary>
  ''' Shows validation messages beside the error-providing control of a field; cleared per control
  ''' by ResetErrorProviders and entirely by ClearData.
  ''' </summary>
  Private myErrorProvider As New ErrorProvider(Me)

  ''' <summary>
  ''' Maps each field that received an input control from the layout to that control; filled by
  ''' FillTableEditor and used for enabling, focusing, tooltips and error lookup. Lookups test
  ''' ContainsKey first, so a displayed field without a control is skipped.
  ''' </summary>
  Private myEditableControlsByField As New Dictionary(Of Field, Control)

  ''' <summary>
  ''' Controls whose width style is Maximum; CreateControls anchors each of them to the right so
  ''' they stretch with the editor.
  ''' </summary>
  Private myMaximumWidthControls As New List(Of Control)

  ''' <summary>
  ''' True once the current row has content. CanAddNewRow needs it (unless no row is current), so a
  ''' freshly added, untouched row blocks adding another; AddNewRow clears it, while content
  ''' changes, accessor data changes and HandleNewPrimaryKey set it.
  ''' </summary>
  Private myCurrentRowIsFilled As Boolean

  ''' <summary>
  ''' Fetched lazily by MyBindingContext and then kept; every position, count and current-row query
  ''' in the class goes through this one manager.
  ''' </summary>
  Private myCachedCurrencyManager As CurrencyManager

#Region " Display and Edit Data "

#Region " Private Methods "

  ''' <summary>
  ''' Looks up the CurrencyManager the BindingContext holds for the table named after the first view
  ''' part, the same table the controls are bound to, so navigation and bound controls move
  ''' together.
  ''' </summary>
  Private Function MyBindingContext() As CurrencyManager
    If myCachedCurrencyManager Is Nothing Then
      myCachedCurrencyManager = DirectCast( _
          Me.BindingContext(Me.DataAccessor.Data.Tables(Me.DataForm.View.ViewParts.Item(0).Name)), _
          CurrencyManager)
    End If
    Return myCachedCurrencyManager
  End Function

  ''' <summary>
  ''' The manager's list is the table's DataView, so row order here is the view's current sort, for
  ''' example by the sequence column after AddNewRow or a list move.
  ''' </summary>
  Private Function MyDataView() As DataView
    Return DirectCast(MyBindingContext.List, DataView)
  End Function

  ''' <summary>
  ''' Sets NoEdit on each mapped control of the first view part: a control is editable only when a
  ''' row is current, the user may update the table or the row was just added, and the field's
  ''' UserInterface is Editable. Example: without update permission a newly added row stays editable
  ''' while an existing row turns read-only.
  ''' </summary>
  Private Sub EnableEditableControls()
    Dim enableEdit As Boolean
    With Me.MyBindingContext
      If .Position < 0 Then
        enableEdit = False
      Else
        enableEdit = _
            (Me.CurrentUserPermissions.IsGranted(Operations.UpdateFirstTable) Or _
            Me.CurrentRow.RowState = DataRowState.Added)
      End If
    End With
    For Each viewTable As ViewTable In Me.DataForm.View.ViewParts.Item(0).ViewTables
      For Each viewField As ViewField In viewTable.DisplayFields
        With viewField
          If Me.myEditableControlsByField.ContainsKey(.Field) Then
            DirectCast(Me.myEditableControlsByField.Item(.Field), IDataControl).NoEdit = _
                Not (enableEdit And _
                (.Field.UserInterface = Field.UserInterfaceOption.Editable))
          End If
        End With
      Next
    Next
  End Sub

  <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", _
      "CA2000:Dispose objects before losing scope")> _
  Private Sub AddControl(ByVal ctrl As Control, _
      ByVal neededWidth As Integer, ByVal neededHeight As Integer)

    ' A negative width or height means use the control's own size; the control is briefly added to
    ' cMainPanel so that size is settled before it is read, then removed again.
    If (neededWidth < 0) Or (neededHeight < 0) Then
      'Temporär hinzufügen, um Abmessungen richtig zu bestimmen
      Me.cMainPanel.Controls.Add(ctrl)
      If neededWidth < 0 Then neededWidth = ctrl.Width
      If neededHeight < 0 Then neededHeight = ctrl.Height
      Me.cMainPanel.Controls.Remove(ctrl)
    End If

    With ctrl
      .Left = Distance
      .Top = Distance
      .Width = neededWidth
      .Height = neededHeight
      ' The control sits at Distance from the top left corner; myMaxX grows to include its right
      ' edge plus a margin, e.g. width 300 gives 8 + 300 + 8 = 316.
      Me.myMaxX = Math.Max(Me.myMaxX, .Left + neededWidth + Distance)
      Me.myMaxY = Math.Max(Me.myMaxY, .Top + .Height)
      .Parent = Me
    End With
    ' Right anchoring lets the control widen with the editor; cMainPanel becomes its final parent.
    ctrl.Anchor = ctrl.Anchor Or AnchorStyles.Right
    Me.cMainPanel.Controls.Add(ctrl)
  End Sub

  ''' <summary>
  ''' Control and Maximum both keep the control's own dimension, since Maximum controls are
  ''' stretched later by anchoring rather than by a fixed size; Explicit takes the size from the
  ''' creator info.
  ''' </summary>
  Private Function GetNeededControlDimension(ByVal style As ControlCreatorInfo.SizeStyle, _
      ByVal controlDimension As Integer, ByVal explicitDimension As Integer) As Integer

    Select Case style
      Case ControlCreatorInfo.SizeStyle.Control
        Return controlDimension
      Case ControlCreatorInfo.SizeStyle.Explicit
        Return explicitDimension
      Case ControlCreatorInfo.SizeStyle.Maximum
        Return controlDimension
    End Select
  End Function

  ''' <summary>
  ''' The separate control for DetailReferenceField placed above the layout panel, or Nothing when
  ''' none was created; CreateControls later widens it to cMainPanel minus both margins.
  ''' </summary>
  Private myDetailReferenceControl As Control
  <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", _
      "CA2000:Dispose objects before losing scope")> _
  Private Sub CreateDetailReferenceControl(ByVal dataTable As DataTable)
    If Not Me.DetailReferenceField Is Nothing Then
      Dim info As New ControlCreatorInfo(Me.DetailReferenceField, False, True, False)
      If Global.MiraRex.ApplicationCreator.WinForms.ApplicationCompleter.CreateControlUsingDefaultCreators(info) Is Nothing Then Return

      Dim neededWidth As Integer = GetNeededControlDimension(info.WidthStyle, _
          info.Control.Width, info.ExplicitWidth)
      Dim neededHeight As Integer = GetNeededControlDimension(info.HeightStyle, _
          info.Control.Height, info.ExplicitHeight)

      If info.WidthStyle = ControlCreatorInfo.SizeStyle.Maximum Then
        Me.myMaximumWidthControls.Add(info.Control)
      End If
      Me.AddControl(info.Control, neededWidth, neededHeight)
      Me.myDetailReferenceControl = info.Control
      If info.BoundProperty.Length > 0 Then
        info.Control.DataBindings.Add(info.BoundProperty, dataTable, _
            Me.DataForm.View.FindDisplayField(Me.DetailReferenceField).Name)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Builds the editing surface unless the hint asks for navigation only: detail reference control
  ''' on top, the layout table's panel below it, tooltips, content-change handlers and, when one
  ''' control should take the remaining height, stretching of each enclosing panel. Later code
  ''' relies on the collections FillTableEditor fills here.
  ''' </summary>
  Private Sub CreateControls(ByVal dataTable As DataTable, ByVal sc As ShortcutGenerator, ByVal layoutTable As LayoutTable)
    Me.SuspendLayout()

    If Not Me.myIsNavigationOnly Then
      CreateDetailReferenceControl(dataTable)

      ' The args carry this editor's own collections, so the controls FillTableEditor creates end
      ' up in myEditableControlsByField, myErrorProvidingControlsByEditableControl and
      ' myMaximumWidthControls.
      Dim args As New Hints.FillTableEditorArgs(dataTable, Me.DataForm, _
          Me.DetailReferenceField, Me.CurrentUserPermissions.IsGranted(Operations.UpdateFirstTable), _
          Me.Accessor.RuntimeCalculatedValues, _
          Me.myMaximumWidthControls, Me.myEditableControlsByField, _
          Me.myErrorProvidingControlsByEditableControl, sc, _
          New Dictionary(Of Field, ControlCreatorInfo))
      layoutTable.FillTableEditor(args)

      ' Fields with a description get it as tooltip on the input control and, where one is mapped,
      ' on its error-providing control as well.
      For Each entry As KeyValuePair(Of Field, Control) In Me.myEditableControlsByField
        If entry.Key.Description.Length > 0 Then
          Dim toolTipText As String = entry.Key.GetFullDescription()
          Me.CtlToolTip.SetToolTip(entry.Value, toolTipText)
          If Me.myErrorProvidingControlsByEditableControl.ContainsKey(entry.Value) Then
            Me.CtlToolTip.SetToolTip( _
                Me.myErrorProvidingControlsByEditableControl.Item(entry.Value), _
                toolTipText)
          End If
        End If
      Next entry

      With DirectCast(args.Control, TableLayoutPanel)
        .AutoSizeMode = AutoSizeMode.GrowOnly
        .Width = Me.cMainPanel.Width
      End With
      ' Replaces any earlier myMaxX with the layout's needed width but not below MinimalWidth;
      ' e.g. a needed width of 280 gives 350.
      Me.myMaxX = Math.Max(args.NeededWidth, MinimalWidth)
      With DirectCast(args.Control, TableLayoutPanel)
        .Left = 0
        .Top = Me.myMaxY

        ' An auto-sized last column is switched to a percentage column so it takes up the spare
        ' width once the panel is stretched to the editor width.
        With .ColumnStyles(.ColumnCount - 1)
          If .SizeType = SizeType.AutoSize Then
            .SizeType = SizeType.Percent
            .Width = 1
          End If
        End With

        .Width = Me.Width
        .Padding = New Padding(Distance)
        Me.cMainPanel.Controls.Add(args.Control)
        .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right

        ' myMaxY now marks the bottom of the layout panel plus a margin, which PreferredHeight
        ' reads.
        Me.myMaxY = .Top + .Height + Distance
      End With

      'ErrorProviding Control dem zuständigen Editing Control zuordnen
      Me.Accessor.RuntimeCalculatorsEnabled = True
      ' Fields of the first view table whose control is an IDataControl get a ContentChanged
      ' handler; each change marks the row filled and reports changed data.
      For Each viewField As ViewField In Me.DataForm.View.FirstViewTable.DisplayFields
        If Me.myEditableControlsByField.ContainsKey(viewField.Field) Then
          Dim dataControl As IDataControl = TryCast(Me.myEditableControlsByField.Item(viewField.Field), IDataControl)
          If Not dataControl Is Nothing Then
            AddHandler dataControl.ContentChanged, _
                New EventHandler(AddressOf Me.ControlContentChangedEventHandler)
          End If
        End If
      Next

      'Falls es eine Control gibt, die größenvariabel bleiben sollen, wird das nachgeholt
      If Not args.MaximumHeightControl Is Nothing Then
        ' Bottom anchoring lets the chosen control grow with its container, and the layout panel
        ' is first stretched to the editor's bottom less one margin.
        args.MaximumHeightControl.Anchor = args.MaximumHeightControl.Anchor Or AnchorStyles.Bottom

        With DirectCast(args.Control, TableLayoutPanel)
          .Height = Me.Height - .Top - Distance
        End With
        ' Walks upward through parent TableLayoutPanels starting at the tall control's parent, and
        ' stops at args.Control or at the first parent that is not a TableLayoutPanel.
        Dim langezogenerPanel As TableLayoutPanel = _
        TryCast(args.MaximumHeightControl.Parent, TableLayoutPanel)

        While Not langezogenerPanel Is Nothing
          ' Row styles are padded up to RowCount so the last row has a style object that can be
          ' set to 100 percent height.
          While langezogenerPanel.RowStyles.Count < langezogenerPanel.RowCount
            langezogenerPanel.RowStyles.Add(New RowStyle)
          End While

          With langezogenerPanel.RowStyles(langezogenerPanel.RowCount - 1)
            .SizeType = SizeType.Percent
            .Height = 100
          End With

          langezogenerPanel.Anchor = langezogenerPanel.Anchor Or AnchorStyles.Bottom

          'bei der EditableTable ist langezogenerPanel gleich dem angeschmissenen Tabellenpanel
          If langezogenerPanel Is args.Control Then
            'logischerweise ist man fertig, wenn man die angeschmissene Tabelle bearbeitet hat
            langezogenerPanel = Nothing
          Else
            'ansonsten zieht man auch den Vater des Tabellenpanels langer
            langezogenerPanel = TryCast(langezogenerPanel.Parent, TableLayoutPanel)
          End If
        End While
      End If
    End If

    'Falls eine Detailauswahl extra steht.....
    If Not Me.myDetailReferenceControl Is Nothing Then
      ' Fills the main panel's width minus a margin on each side.
      Me.myDetailReferenceControl.Width = _
          Me.cMainPanel.Width - (2 * Distance)
    End If

    For Each maximumWidthControl As Control In Me.myMaximumWidthControls
      With maximumWidthControl
        .Anchor = .Anchor Or AnchorStyles.Right
      End With
    Next

    Me.ResumeLayout()
  End Sub

  ''' <summary>
  ''' Before the message, the sequence list selection is put back on the binding position, with
  ''' myIgnoreRowSequenceEvent keeping that change from calling DisplayRow. Abort shows an error and
  ''' returns False; Warn asks and returns True only when OK is chosen.
  ''' </summary>
  Private Function DisplayErrorMessage(ByVal errorMessage As String, _
      ByVal action As RowValidatorAction) As Boolean

    Me.myIgnoreRowSequenceEvent = True
    Me.cRowSequenceList.SelectedIndex = Me.MyBindingContext.Position
    Me.myIgnoreRowSequenceEvent = False

    Select Case action
      Case RowValidatorAction.Abort
        MessageBox.Show(errorMessage, Me.MessageBoxCaption, MessageBoxButtons.OK, _
            MessageBoxIcon.Error)
        Return False
      Case RowValidatorAction.Warn
        Return MessageBox.Show(errorMessage & Environment.NewLine & Environment.NewLine & _
            "Möchten Sie trotzdem fortfahren?", _
            Me.MessageBoxCaption, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) _
            = DialogResult.OK
    End Select
  End Function

  ''' <summary>
  ''' Shows an error message that offers no way to continue.
  ''' </summary>
  Private Sub DisplayErrorMessage(ByVal errorMessage As String)
    Me.DisplayErrorMessage(errorMessage, RowValidatorAction.Abort)
  End Sub

  ''' <summary>
  ''' Copies count and position from the binding into the navigator and gives the list's insert
  ''' command the same EnableNew value that CanAddNewRow yields; Find is off for one-to-one detail
  ''' forms.
  ''' </summary>
  Private Sub SetNavigatorProperties()
    Me.cRowNavigator.RowCount = Me.MyBindingContext.Count
    Me.cRowNavigator.RowNumber = Me.MyBindingContext.Position
    Me.cRowNavigator.EnableNew = Me.CanAddNewRow
    Me.cRowNavigator.EnableFind = Not Me.IsOneToOneDetailForm
    Me.cRowSequenceList.InsertItemEnabled = Me.cRowNavigator.EnableNew
  End Sub

  ''' <summary>
  ''' The order is: key change to listeners, then saved-state check, then OnNavigatingToRow calculators for
  ''' the current row, which can be Nothing.
  ''' </summary>
  Private Sub RaiseOnCurrentPrimaryKeyChanged()
    Me.OnCurrentPrimaryKeyChanged( _
        New IPositionedTableEditor.CurrentPrimaryKeyChangedEventArgs(Me.CurrentPrimaryKey))

    Me.OnCheckSavedState(EventArgs.Empty)

    Me.Accessor.InvokeRuntimeCalculators(Nothing, _
        RuntimeCalculatorInvocations.OnNavigatingToRow, Me.CurrentRow)
  End Sub

  ''' <summary>
  ''' Clears the error text on the error-providing control of every mapped field across all view
  ''' parts; each entry in myEditableControlsByField is looked up in
  ''' myErrorProvidingControlsByEditableControl without a ContainsKey test.
  ''' </summary>
  Private Sub ResetErrorProviders()
    For Each viewPart As ViewPart In Me.DataForm.View.ViewParts
      For Each viewTable As ViewTable In viewPart.ViewTables
        For Each viewField As ViewField In viewTable.DisplayFields
          If Me.myEditableControlsByField.ContainsKey(viewField.Field) Then
            Me.myErrorProvider.SetError( _
                Me.myErrorProvidingControlsByEditableControl.Item( _
                Me.myEditableControlsByField.Item(viewField.Field)), String.Empty)
          End If
        Next
      Next
    Next
  End Sub

  ''' <summary>
  ''' Raises CheckAllData and returns whatever the handlers left in AllDataIsValid; AddNewRow,
  ''' DisplayRow and list moves stop when it is False.
  ''' </summary>
  Private Function CheckAllDataIsValid() As Boolean
    Dim eArgs As New ITableEditor.CheckAllDataEventArgs
    Me.OnCheckAllData(eArgs)
    Return eArgs.AllDataIsValid
  End Function

  ''' <summary>
  ''' Text for a row as the first view table's table describes it for an edit view with the detail
  ''' reference field; these strings fill the sequence list.
  ''' </summary>
  Private Function RowDescription(ByVal row As DataRow) As String
    Return ((Me.DataAccessor.View.ViewParts(0).ViewTables(0).Table).RowDescriptionByEditView( _
        row, Me.DetailReferenceField))
  End Function

#Region " RowSequenceList "

  ''' <summary>
  ''' Whether the side list of row descriptions is shown and kept in sync; set once in the
  ''' constructor.
  ''' </summary>
  Private myUseRowSequence As Boolean

  'Wenn myIgnoreRowSequenceEvent True ist, reagiert die RowSequenceList (in der der aktuelle
  'Datensatz angezeigt wird) nicht auf die Auswahl eines durch den Anwender anzuzeigenden
  'Datensatzes. Dies ist notwendig, wenn das Formular geöffnet und dabei (automatisch) der
  'erste Datensatz angezeigt wird.
  Private myIgnoreRowSequenceEvent As Boolean

  ''' <summary>
  ''' Rebuilds the list strings from the DataView in view order and replaces the items only when the
  ''' count or any string differs, so unchanged data leaves the selection alone. OrElse stops before
  ''' indexing itemCollection beyond its count; e.g. items A,B and rows A,B,C set isAllDifferent at
  ''' the third row because 3 &gt; 2.
  ''' </summary>
  Private Sub FillRowSequenceList()
    If Not Me.myUseRowSequence Then Return
    Dim view As DataView = Me.MyDataView

    Dim isAllDifferent As Boolean = False
    Dim itemCollection As StringCollection = Me.cRowSequenceList.Items
    Dim stringList As New StringCollection
    Dim row As String
    Dim counter As Integer = 0

    For Each rowView As DataRowView In view
      row = RowDescription(rowView.Row)
      stringList.Add(row)
      isAllDifferent = isAllDifferent OrElse (stringList.Count > itemCollection.Count) _
          OrElse (row <> itemCollection(stringList.Count - 1))
      counter += 1
    Next

    If isAllDifferent Or (Not itemCollection.Count = stringList.Count) Then
      Me.myIgnoreRowSequenceEvent = True
      Me.cRowSequenceList.Items = stringList
      Me.cRowSequenceList.SelectedIndex = Me.MyBindingContext.Position
      Me.myIgnoreRowSequenceEvent = False
    End If
  End Sub

  ''' <summary>
  ''' Renumbers the sequence column so rows in view order carry 0, 1, 2 and so on while leaving
  ''' insertBeforeIndex free; rows with no value get insertBeforeIndex. Changes are collected first
  ''' and written afterwards, since writing during the loop could reorder a DataView sorted on this
  ''' column. Example: values 0,1,2 with insertBeforeIndex 1 become 0,2,3.
  ''' </summary>
  Private Sub CheckSequence(ByVal insertBeforeIndex As Integer)
    'Datei:Ereignisse:Benutzerdefiniert:SequenzänderungWird prüfend durchegangen
    If Not Me.DataForm.Table.HasRowSequenceField Then Return

    Dim codifier As New Dictionary(Of DataRow, Integer)
    Dim newValue As Integer
    Dim currentField As Object
    Dim colName As String
    Dim drv As DataRowView

    newValue = 0
    colName = Me.DataForm.Table.RowSequenceField.Name
    For Each drv In Me.MyDataView
      ' Once the counter reaches the reserved number it jumps over it; with -1 nothing is reserved
      ' and gaps simply close, e.g. 0,1,5 become 0,1,2.
      If newValue = insertBeforeIndex Then newValue += 1

      currentField = drv.Row(colName)
      If Convert.IsDBNull(currentField) Then
        codifier.Add(drv.Row, insertBeforeIndex)
      Else
        If Not CInt(currentField) = newValue Then
          'kennzeichnen, dass umzucodifizieren ist.
          codifier.Add(drv.Row, newValue)
        End If
        newValue += 1
      End If
    Next

    For Each row As DataRow In codifier.Keys
      row.Item(colName) = codifier.Item(row)
    Next
  End Sub

  ''' <summary>
  ''' Without a reserved slot this closes gaps and gives rows without a sequence value the number
  ''' -1.
  ''' </summary>
  Private Sub CheckSequence()
    Me.CheckSequence(-1)
  End Sub

#End Region

  ''' <summary>
  ''' Adds a row at the given view index after all data passes validation. With a sequence column
  ''' the other rows are renumbered around the index, the new row takes it and the view is sorted by
  ''' that column, so the new row lands at that position before the binding moves there. The row
  ''' starts unfilled, so CanAddNewRow stays False until something marks it filled again.
  ''' </summary>
  Private Function AddNewRow(ByVal insertBeforeRowIndex As Integer) As Boolean
    If Not Me.CanAddNewRow Then Return False
    If Not Me.CheckAllDataIsValid Then Return False

    'Bevor der neue Datensatz angelegt wird, alle anderen Daten prüfen!!!!!
    Dim newRow As DataRow = Me.DataAccessor.AddNewRow(Me.DataForm.View.ViewParts(0), _
        Me.DetailReferenceField, Me.DetailReferenceValue)

    If Me.DataForm.Table.HasRowSequenceField Then
      Me.CheckSequence(insertBeforeRowIndex)
      Dim newFieldName As String = Me.DataForm.Table.RowSequenceField.Name
      newRow.Item(newFieldName) = insertBeforeRowIndex
      DirectCast(Me.MyBindingContext.List, DataView).Sort = newFieldName
    End If

    'CurrencyManager die Arbeit machen lassen!!!
    Me.FillRowSequenceList()
    ' Position is set with the list's selection events muted; PositionChanged, if the position
    ' really changes, still reaches HandleNewPrimaryKey.
    Me.myIgnoreRowSequenceEvent = True
    Me.MyBindingContext.Position = insertBeforeRowIndex
    Me.myIgnoreRowSequenceEvent = False

    Me.OnDataChanged(EventArgs.Empty)
    Me.DefaultFocus()

    Me.myCurrentRowIsFilled = False
    Me.SetNavigatorProperties()
    Return True
  End Function

  'Gibt das erste Steuerelement zurück, das den Fokus über die Tastatur erhalten kann.
  Friend Default ReadOnly Property FirstFocusableControl( _
      ByVal editableOnly As Boolean) As Control

    Get
      'Hauptpanel überprüfen
      For Each viewTable As ViewTable In Me.DataForm.View.ViewParts(0).ViewTables
        ' Fields are visited in display order within the first view part; the first selectable
        ' control wins, and with editableOnly it must also not be NoEdit. As the Default property,
        ' Me(True) in DefaultFocus calls this.
        For Each viewField As ViewField In viewTable.DisplayFields
          If Me.myEditableControlsByField.ContainsKey(viewField.Field) Then
            Dim ctrl As Control = Me.myEditableControlsByField.Item(viewField.Field)

            ' An IFullySelectableControl counts as focusable even when CanSelect is False.
            If (ctrl.CanSelect OrElse TypeOf ctrl Is IFullySelectableControl) AndAlso _
                (editableOnly = False OrElse Not DirectCast(ctrl, IDataControl).NoEdit) Then
              Return ctrl
            End If

            'Untersteuerelemente wie TabPage in PrimaryKeySequenceTable können 
            'CanSelect false liefern, weil sie selbst keine Focus-Events erhalten.
            For Each subCtrl As Control In ctrl.Controls
              'Die Events der Untersteuerelemente überlassen wir dem 
              'Presentation Layer - deshalb keine Prüfung auf NoEdit...
              If subCtrl.CanSelect Then
                Return subCtrl
              End If
            Next subCtrl

          End If
        Next
      Next

      Return Nothing
    End Get
  End Property

  ''' <summary>
  ''' Runs the data accessor's field-based rules for the current row, but only when the view has
  ''' rows.
  ''' </summary>
  Private Sub CallFieldBasedBusinessRules()
    If Me.MyBindingContext.Count > 0 Then
      Me.DataAccessor.CallFieldBasedBusinessRules(Me.CurrentRow)
    End If
  End Sub
#End Region

#End Region

#Region " Data Loading "
  ''' <summary>
  ''' Set by HandleNewPrimaryKey; LoadDetailData clears it before loading so it can tell whether the
  ''' load already moved the position and ran that handler.
  ''' </summary>
  Private myNewPrimaryKeyHandled As Boolean
#End Region

#Region " Drag & Drop "

  ''' <summary>
  ''' A file qualifies when it exists and the table's attachment field accepts its name for storing;
  ''' the table is cast to AttachmentTableBase, the only kind for which the constructor turns on
  ''' AllowDrop.
  ''' </summary>
  Private Function IsValidForDragDrop(ByVal fileName As String) As Boolean
    Return System.IO.File.Exists(fileName) _
           AndAlso DirectCast(Me.DataForm.Table, TableTypes.AttachmentTableBase).AttachmentField.IsFileNameAcceptable(fileName, ActionableFileExtension.ValidActionTypes.Store)
  End Function

  ''' <summary>
  ''' Accepts a drop only when a row may be added and the data holds a non-empty file list;
  ''' directories pass without checking their contents here, each file must qualify, and one
  ''' unqualified file rejects the whole drop.
  ''' </summary>
  Private Function IsValidForDragDrop(ByVal data As IDataObject) As Boolean
    If (Me.CanAddNewRow AndAlso data.GetDataPresent(DataFormats.FileDrop)) Then
      Dim fileNames As String() = DirectCast(data.GetData(DataFormats.FileDrop), String())

      If fileNames.Length > 0 Then
        For Each fileName As String In fileNames
          If Not System.IO.Directory.Exists(fileName) _
             AndAlso Not IsValidForDragDrop(fileName) Then
            'Invalid file
            Return False
          End If
        Next

        Return True
      End If
    End If

    Return False
  End Function

  ''' <summary>
  ''' Each file becomes a new row: it is loaded into an attachment value, serialized, and written to
  ''' the column of the attachment field's display field on the new current row. Nothing is stored
  ''' when AddNewRow refuses.
  ''' </summary>
  Private Sub AcceptFile(ByVal fileName As String)
    If Me.CanAddNewRow AndAlso IsValidForDragDrop(fileName) Then
      If Not Me.AddNewRow() Then Return

      Dim field As FieldTypes.AttachmentFieldBase = DirectCast(Me.DataForm.Table, TableTypes.AttachmentTableBase).AttachmentField

      Dim attachment As AttachmentValueBase = field.CreateAttachmentValue()
      attachment.Load(fileName)
      Dim serializedValue As Byte() = attachment.Serialize

      Me.CurrentRow.Item(Me.DataForm.View.FindDisplayField(field).Name) = serializedValue
    End If
  End Sub

  Private Sub TableEditor_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) _
  Handles Me.DragEnter
    If IsValidForDragDrop(e.Data) Then
      e.Effect = DragDropEffects.Copy
    Else
      e.Effect = DragDropEffects.None
    End If
  End Sub

  ''' <summary>
  ''' Directories are expanded one level through Directory.GetFiles, so files in subdirectories are
  ''' not taken; each file is then checked again by AcceptFile.
  ''' </summary>
  Private Sub TableEditor_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) _
   Handles Me.DragDrop
    If IsValidForDragDrop(e.Data) Then
      e.Effect = DragDropEffects.Copy

      Dim fileNames As String() = DirectCast(e.Data.GetData(DataFormats.FileDrop), String())

      For Each fileName As String In fileNames
        If System.IO.Directory.Exists(fileName) Then
          Dim files As String() = System.IO.Directory.GetFiles(fileName)

          For Each file As String In files
            Me.AcceptFile(file)
          Next
        Else
          Me.AcceptFile(fileName)
        End If
      Next
    End If
  End Sub

#End Region

  ''' <summary>
  ''' Whenever the editor becomes visible its saved state is rechecked.
  ''' </summary>
  Private Sub DataFormEditor_VisibleChanged( _
   ByVal sender As Object, ByVal e As System.EventArgs) _
   Handles MyBase.VisibleChanged
    If Me.Visible Then Me.OnCheckSavedState(EventArgs.Empty)
  End Sub

  ''' <summary>
  ''' Width of the sequence list and of the content as read by PreferredWidth, and the editor width
  ''' last used to split them.
  ''' </summary>
  Private myPreferredWidthLeft, myPreferredWidthRight, myOldWidth As Integer
  Private Sub DataFormEditor_Resize( _
      ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

    'Breite von cRowSequenceList genau während der Designphase bestimmen und dann diese beiden
    'Properties und den Resize-Handler weg machen.
    If (0 < Me.myPreferredWidthLeft And 0 < Me.myPreferredWidthRight And _
          Me.myUseRowSequence And Not Me.Width = Me.myOldWidth) Then

      ' Splits the width minus the splitter in the ratio captured by PreferredWidth, using integer
      ' division. Example: width 804, splitter 4 and parts 200 and 600 give 800 * 200 \ 800 = 200
      ' for the list.
      Me.cRowSequenceList.Width = _
          (Me.Width - Me.cSplitter.Width) * Me.myPreferredWidthLeft \ _
          (Me.myPreferredWidthLeft + Me.myPreferredWidthRight)
      Me.myOldWidth = Me.Width
    End If

  End Sub

  ''' <summary>
  ''' Registered in the constructor on the cached CurrencyManager, so each position change of the
  ''' binding ends here.
  ''' </summary>
  Private Sub BindingContextPositionChangedEventHandler( _
      ByVal sender As Object, ByVal e As System.EventArgs)

    Me.HandleNewPrimaryKey()
  End Sub

  ''' <summary>
  ''' User selections in the list navigate without not-found message or default focus; selections
  ''' set by code are muted through myIgnoreRowSequenceEvent.
  ''' </summary>
  Private Sub cRowSequenceList_SelectedIndexChanged( _
      ByVal sender As Object, ByVal e As System.EventArgs) _
      Handles cRowSequenceList.SelectedIndexChanged

    If Not Me.myIgnoreRowSequenceEvent Then
      Me.DisplayRow(Me.cRowSequenceList.SelectedIndex, False, False)
    End If
  End Sub

  ''' <summary>
  ''' Handles a drag within the list. After validation the sequence is compacted so values equal
  ''' view positions, the moved row takes ToIndex and the rows in between shift by one; e.IsAllowed
  ''' tells the list whether to keep the move. Example: moving 1 to 3 among rows 0 to 4 gives them
  ''' the values 0,3,1,2,4.
  ''' </summary>
  Private Sub cRowSequenceList_ItemMoved( _
      ByVal sender As Object, ByVal e As DragDropListBoxItemMovedEventArgs) _
      Handles cRowSequenceList.ItemMoved

    Dim colName As String
    'Datei:Ereignisse:Benutzerdefiniert:SequenzänderungWird prüfend durchegangen
    Dim codifier As New Dictionary(Of DataRow, Integer)
    Dim newIndex As Integer
    Dim row As DataRow

    Me.FillRowSequenceList()
    If Me.CheckAllDataIsValid Then

      Me.CheckSequence()

      colName = Me.DataForm.Table.RowSequenceField.Name
      If (e.FromIndex < e.ToIndex) Then
        For Each drv As DataRowView In Me.MyDataView
          row = drv.Row
          newIndex = DirectCast(row.Item(colName), Integer)
          If (newIndex = e.FromIndex) Then
            codifier.Add(drv.Row, e.ToIndex)
          ElseIf Not (newIndex <= e.FromIndex) And (newIndex <= e.ToIndex) Then
            codifier.Add(drv.Row, newIndex - 1)
          End If
        Next
      ElseIf (e.FromIndex > e.ToIndex) Then
        For Each drv As DataRowView In Me.MyDataView
          row = drv.Row
          newIndex = DirectCast(row.Item(colName), Integer)
          If (newIndex = e.FromIndex) Then
            codifier.Add(drv.Row, e.ToIndex)
          ElseIf (newIndex < e.FromIndex) And Not (newIndex < e.ToIndex) Then
            codifier.Add(drv.Row, newIndex + 1)
          End If
        Next
      End If

      For Each row In codifier.Keys
        row.Item(colName) = codifier.Item(row)
      Next

      ' Re-sorting by the sequence column puts the rows in their new order, then the binding
      ' follows the moved row to ToIndex.
      If Not e.FromIndex = e.ToIndex Then
        Me.OnDataChanged(EventArgs.Empty)

        'CurrencyManager die Arbeit machen lassen!!!
        CType(Me.MyBindingContext.List, DataView).Sort = colName
        Me.MyBindingContext.Position = e.ToIndex
      End If
      e.IsAllowed = True
    Else
      e.IsAllowed = False
    End If
  End Sub

  ''' <summary>
  ''' Inserts a new row before the current one.
  ''' </summary>
  Private Sub cRowSequenceList_InsertItem( _
      ByVal sender As Object, ByVal e As System.EventArgs) _
      Handles cRowSequenceList.InsertItem
    Me.AddNewRow(Me.MyBindingContext.Position)
  End Sub

  ''' <summary>
  ''' An edit in a bound control marks the row filled, which lets CanAddNewRow allow the next new
  ''' row, and refreshes the navigator.
  ''' </summary>
  Private Sub ControlContentChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Me.OnDataChanged(EventArgs.Empty)
    Me.myCurrentRowIsFilled = True
    Me.SetNavigatorProperties()
  End Sub

  ''' <summary>
  ''' Navigator moves show a not-found message and set the default focus.
  ''' </summary>
  Private Sub cRowNavigator_MoveToRow( _
      ByVal sender As Object, ByVal e As RowNavigator.MoveToRowEventArgs) _
      Handles cRowNavigator.MoveToRow

    Me.DisplayRow(e.TargetRowNumber, True, True)
  End Sub

  Private Sub cRowNavigator_AddNewRow(ByVal sender As Object, ByVal e As System.EventArgs) _
      Handles cRowNavigator.AddNewRow
    Me.AddNewRow()
  End Sub

  Private Sub cRowNavigator_DeleteCurrentRow( _
      ByVal sender As Object, ByVal e As EventArgs) _
      Handles cRowNavigator.DeleteCurrentRow
    Me.DeleteCurrentRow()
  End Sub

  Private Sub cRowNavigator_FindRow( _
      ByVal sender As Object, ByVal e As EventArgs) _
      Handles cRowNavigator.FindRow
    Me.FindRowInteractive()
  End Sub

  ''' <summary>
  ''' For Warn results with a message the user decides whether to continue. When not continuing, the
  ''' message goes on the field's error-providing control, with the icon right of a label and left
  ''' of other controls; an empty message clears it. The first control with a message is kept in
  ''' myErrorFocusControl for CheckCurrentRowDataIsValid to focus.
  ''' </summary>
  Private Sub ColumnValueCheckedEventHandler( _
      ByVal sender As Object, ByVal e As DataAccessor.ColumnValueCheckedEventArgs)

    If e.ErrorMessage.Length > 0 And e.Action = RowValidatorAction.Warn Then
      e.ContinueAfterWarning = Me.DisplayErrorMessage(e.ErrorMessage, RowValidatorAction.Warn)
    End If

    If Not e.ContinueAfterWarning Then
      If Me.myEditableControlsByField.ContainsKey(e.ViewField.Field) Then
        Dim ctrl As Control = Me.myEditableControlsByField.Item(e.ViewField.Field)
        Dim errControl As Control = Me.myErrorProvidingControlsByEditableControl.Item(ctrl)
        If TypeOf errControl Is Label Then
          myErrorProvider.SetIconAlignment(errControl, ErrorIconAlignment.MiddleRight)
        Else
          myErrorProvider.SetIconAlignment(errControl, ErrorIconAlignment.MiddleLeft)
        End If
        myErrorProvider.SetError(errControl, e.ErrorMessage.Replace("&", "&&"))
        If e.ErrorMessage.Length > 0 And Me.myErrorFocusControl Is Nothing Then
          Me.myErrorFocusControl = ctrl
        End If
      End If
    End If
    ' Handled apart from the error display, so a value that changed marks the data as changed even
    ' when it was accepted.
    If e.ValueChanged Then Me.OnDataChanged(EventArgs.Empty)
  End Sub

  ''' <summary>
  ''' Refresh makes the bound controls reread the data after the accessor changed it; the row then
  ''' counts as filled.
  ''' </summary>
  Private Sub TableEditor_DataAccessorDataChanged(ByVal sender As Object, ByVal e As EventArgs) _
      Handles MyBase.DataAccessorDataChanged
    'Die Fälle von Datenänderung weiter in der Hierarchie nach unten erschalten
    Me.MyBindingContext.Refresh()
    Me.myCurrentRowIsFilled = True
    Me.SetNavigatorProperties()
  End Sub

  'anlegen und füllen des DataAccessor - handler
  '------------------------------------------------------------
  Private myErrorFocusControl As Control

  ''' <summary>
  ''' Moves focus to the field's control when the accessor asks; fields without a control are
  ''' ignored.
  ''' </summary>
  Private Sub UISetFocusHandler( _
      ByVal sender As Object, ByVal e As DataAccessor.UISetFocusEventArgs)
    If Me.myEditableControlsByField.ContainsKey(e.ViewField.Field) Then
      Me.myEditableControlsByField(e.ViewField.Field).Focus()
    End If
  End Sub

  Private Sub UIEnableControlHandler( _
      ByVal sender As Object, ByVal e As DataAccessor.UIEnableControlEventArgs)
    If Me.myEditableControlsByField.ContainsKey(e.ViewField.Field) Then
      ' NoEdit is set when the field is read-only, when e.Enable is False, when Update is not
      ' granted, or when MaxUIOperations lacks UpdateFirstTable.
      DirectCast(Me.myEditableControlsByField.Item(e.ViewField.Field), IDataControl).NoEdit = _
          Not (Not e.ViewField.IsReadOnly) OrElse _
          Not e.Enable OrElse _
          Not Me.CurrentUserPermissions.IsGranted(Operations.UpdateFirstTable) OrElse _
          Not (CInt(Me.DataForm.Table.MaxUIOperations) And Operations.UpdateFirstTable) <> 0
    End If
  End Sub

  ''' <summary>
  ''' UserAnsweredOK is True only when the positive button of the requested style (OK or Yes) is
  ''' clicked; the table's friendly name is the caption.
  ''' </summary>
  Private Sub UIQueryConfirmationHandler( _
      ByVal sender As Object, ByVal e As DataAccessor.UIQueryConfirmationEventArgs)
    Dim style As MessageBoxButtons
    Dim defaultValue As DialogResult

    Select Case e.Style
      Case IUserInterfaceConnector.ConfirmationStyle.OkCancel
        style = MessageBoxButtons.OKCancel
        defaultValue = DialogResult.OK
      Case IUserInterfaceConnector.ConfirmationStyle.YesNo
        style = MessageBoxButtons.YesNo
        defaultValue = DialogResult.Yes
    End Select

    e.UserAnsweredOK = _
        MessageBox.Show(Me.ParentForm, e.Message, _
        Me.DataForm.Table.FriendlyName, style, MessageBoxIcon.Question) = defaultValue
  End Sub

  ''' <summary>
  ''' Maps each dialog button to the matching YesNoCancelValue, with Yes as default button.
  ''' </summary>
  Private Sub UIQueryYesNoCancelHandler( _
      ByVal sender As Object, ByVal e As DataAccessor.UIQueryYesNoCancelEventArgs)
    Select Case MessageBox.Show(Me.Parent, e.Message, _
        Me.DataForm.Table.FriendlyName, _
        MessageBoxButtons.YesNoCancel, _
        MessageBoxIcon.Question, _
        MessageBoxDefaultButton.Button1)
      Case DialogResult.Yes
        e.Answer = YesNoCancelValue.Yes
      Case DialogResult.No
        e.Answer = YesNoCancelValue.No
      Case DialogResult.Cancel
        e.Answer = YesNoCancelValue.Cancel
    End Select
  End Sub
  ''' <summary>
  ''' Error messages get the error icon and others the information icon, shown over the parent form.
  ''' </summary>
  Private Sub UIDisplayMessageHandler( _
      ByVal sender As Object, ByVal e As DataAccessor.UIDisplayMessageEventArgs)
    Dim icon As MessageBoxIcon
    If e.IsErrorMessage Then
      icon = MessageBoxIcon.Error
    Else
      icon = MessageBoxIcon.Information
    End If
    MessageBox.Show(Me.ParentForm, _
        e.Message, Me.DataForm.Table.FriendlyName, _
        MessageBoxButtons.OK, icon)
  End Sub
#End Region

#Region " Constructors "

  ''' <summary>
  ''' True for a DetailForm whose reference field is one-to-one; such forms hide the sequence list,
  ''' disable Find and allow adding only while no row is current.
  ''' </summary>
  Private Function IsOneToOneDetailForm() As Boolean
    Return TypeOf Me.DataForm Is DetailForm _
        AndAlso (Not CType(Me.DataForm, DetailForm).ReferenceField Is Nothing) _
        AndAlso CType(Me.DataForm, DetailForm).ReferenceField.Type = FieldTypes.ReferenceField.ReferenceType.OneToOne
  End Function

  ''' <summary>
  ''' Taken from the TableEditorHint; when True, CreateControls builds no input controls and only
  ''' navigation remains.
  ''' </summary>
  Private myIsNavigationOnly As Boolean
  ' sc = ShortcutGenerator
  <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", _
      "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId:="parentIs")> _
  Public Sub New(ByVal applicationCompleter As ApplicationCompleter, _
      ByVal dataForm As DataFormBase, ByVal usePrimaryKey As Boolean, _
      ByVal primaryKey As Guid, ByVal sc As ShortcutGenerator, _
      ByVal parentIsTabPage As Boolean, ByVal masterForm As MasterForm, _
      ByVal masterEditor As MasterFormEditor)
    ' Order matters: data is loaded before controls are built so they bind to the loaded table,
    ' and the PositionChanged and accessor handlers are added only near the end, so the initial
    ' load does not run HandleNewPrimaryKey; the last three calls produce its effects explicitly.
    MyBase.New(applicationCompleter, dataForm)
    Me.InitializeComponent()
    Me.ScaleRowNavigatorHeight()

    Me.cSplitter.Left = VisualStyleForm.ScaleForUser(Me.cSplitter.Left)

    'RowSequenceList initialisieren
    'Datei:UI:Benutzeroberfläche:Sequenz erzeugen
    Me.myUseRowSequence = (Not usePrimaryKey Or TypeOf dataForm Is DetailForm) _
        And Not IsOneToOneDetailForm()
    Me.cRowSequenceList.Visible = Me.myUseRowSequence
    ' Reordering needs a sequence column and update permission; inserting from the list also needs
    ' insert permission.
    Me.cRowSequenceList.SequencingEnabled = _
        Me.DataForm.Table.HasRowSequenceField And Me.CurrentUserPermissions.IsGranted(Operations.UpdateFirstTable)
    Me.cRowSequenceList.InsertItemEnabled = _
        Me.cRowSequenceList.SequencingEnabled And Me.CurrentUserPermissions.IsGranted(Operations.InsertIntoFirstTable)
    Me.cSplitter.Visible = Me.cRowSequenceList.Visible

    ' A 3D border frames the panel unless the editor sits in a tab page without a list.
    If (Me.myUseRowSequence Or Not parentIsTabPage) Then
      Me.cMainPanel.BorderStyle = BorderStyle.Fixed3D
    Else
      Me.cMainPanel.BorderStyle = BorderStyle.None
    End If

    If usePrimaryKey Then
      Me.DataAccessor.LoadData(False, primaryKey)
    Else
      Me.DataAccessor.LoadData(False)
    End If

    Me.OnCheckSavedState(EventArgs.Empty)

    Me.FillRowSequenceList()
    Me.myCurrentRowIsFilled = _
        Me.DataAccessor.Data.Tables(Me.DataForm.View.ViewParts(0).Name).Rows.Count >= 0

    ' Without a TableEditorHint all controls are built with labels above them; when the form has
    ' no layout hint, one is created from the layout type, and EnsureLayout is called with the
    ' table before CreateControls uses its CustomLayout.
    Dim detailEditorHint As Hints.TableEditorHint = dataForm.Hints.FindFirst(Of Hints.TableEditorHint)()
    Dim layoutType As Hints.TableEditorLayoutType
    If detailEditorHint Is Nothing Then
      Me.myIsNavigationOnly = False
      layoutType = Hints.TableEditorLayoutType.LabelsAboveControls
    Else
      Me.myIsNavigationOnly = detailEditorHint.NavigationOnly
      layoutType = detailEditorHint.Layout
    End If

    Dim layoutHint As Hints.TableEditorLayoutHint = _
        dataForm.Hints.FindFirst(Of Hints.TableEditorLayoutHint)()
    If layoutHint Is Nothing Then
      layoutHint = New Hints.TableEditorLayoutHint(layoutType)
    End If
    layoutHint.EnsureLayout(dataForm.Table)
    Me.CreateControls(Me.DataAccessor.Data.Tables(Me.DataForm.View.ViewParts(0).Name), sc, layoutHint.CustomLayout)

    ' The form's description becomes the panel tooltip, falling back to the table's description;
    ' with neither, no tooltip is set.
    Dim toolTipText As String = dataForm.Description

    If toolTipText.Length = 0 Then
      toolTipText = dataForm.Table.Description
    End If

    If toolTipText.Length > 0 Then
      Me.CtlToolTip.SetToolTip(Me.cMainPanel, toolTipText)
    End If

    'Navigation durch die Daten einstellen
    With Me.cRowNavigator
      ' EnableNew and EnableDelete start from plain permissions here; SetNavigatorProperties later
      ' replaces EnableNew with CanAddNewRow.
      .SetRowCountAndNumber(Me.MyBindingContext.Count, Me.MyBindingContext.Position)

      .EnableNew = Me.CurrentUserPermissions.IsGranted(Operations.InsertIntoFirstTable)
      .EnableFind = True
      .EnableDelete = Me.CurrentUserPermissions.IsGranted(Operations.DeleteFromFirstTable)

      .EnableTableActions(dataForm.View.FirstViewTable.Table, masterForm, masterEditor, dataForm, Me)
    End With

    AddHandler Me.MyBindingContext.PositionChanged, AddressOf Me.BindingContextPositionChangedEventHandler
    AddHandler Me.DataAccessor.ColumnValueChecked, _
      New EventHandler(Of DataAccessor.ColumnValueCheckedEventArgs)(AddressOf Me.ColumnValueCheckedEventHandler)
    AddHandler Me.DataAccessor.UISetFocus, _
        New EventHandler(Of DataAccessor.UISetFocusEventArgs)(AddressOf Me.UISetFocusHandler)
    AddHandler Me.DataAccessor.UIEnableControl, _
        New EventHandler(Of DataAccessor.UIEnableControlEventArgs)(AddressOf Me.UIEnableControlHandler)
    AddHandler Me.DataAccessor.UIQueryConfirmation, _
        New EventHandler(Of DataAccessor.UIQueryConfirmationEventArgs)(AddressOf Me.UIQueryConfirmationHandler)

    AddHandler Me.DataAccessor.UIQueryYesNoCancel, _
        New EventHandler(Of DataAccessor.UIQueryYesNoCancelEventArgs)(AddressOf Me.UIQueryYesNoCancelHandler)
    AddHandler Me.DataAccessor.UIDisplayMessage, _
        New EventHandler(Of DataAccessor.UIDisplayMessageEventArgs)(AddressOf Me.UIDisplayMessageHandler)

    ' Dropping files is turned on only for attachment tables, which the drag-and-drop code casts
    ' to.
    If TypeOf dataForm.Table Is TableTypes.AttachmentTableBase Then
      Me.AllowDrop = True
    End If

    Me.EnableEditableControls()
    Me.CallFieldBasedBusinessRules()

    Me.RaiseOnCurrentPrimaryKeyChanged()
  End Sub

#End Region

  ''' <summary>
  ''' Pushes pending control edits into the current row; CanDuplicateCurrentRow, CanMergeCurrentRow,
  ''' CheckCurrentRowDataIsValid and TryRowCommand call it first.
  ''' </summary>
  Public Overrides Sub EndCurrentEdit()
    Me.MyBindingContext.EndCurrentEdit()
  End Sub

  ''' <summary>
  ''' Discards pending control edits of the current row; DeleteCurrentRow does this before asking
  ''' anything.
  ''' </summary>
  Public Overrides Sub CancelCurrentEdit()
    Me.MyBindingContext.CancelCurrentEdit()
  End Sub

  ''' <summary>
  ''' Focuses the first editable focusable control, else the first focusable one, and selects its
  ''' whole content when it supports that.
  ''' </summary>
  Public Sub DefaultFocus() Implements IDefaultFocus.DefaultFocus
    Dim ctrl As Control = Me(True)
    If ctrl Is Nothing Then
      ctrl = Me(False)
    End If

    If Not ctrl Is Nothing Then
      ctrl.Focus()

      If TypeOf ctrl Is IFullySelectableControl Then
        DirectCast(ctrl, IFullySelectableControl).SelectFullContent()
      End If
    End If
  End Sub

  'Prüft alle vom Endanwender erreichbaren Daten des Datensatzes auf ihre Richtigkeit
  'Wird bei Verlassen per Navigator gerufen.
  Public Function CheckCurrentRowDataIsValid() As Boolean Implements IPositionedTableEditor.CheckCurrentRowDataIsValid
    ' Cleared so ColumnValueChecked events raised during this check can record the first failing
    ' control. With no current row the data counts as valid; on success the sequence list is
    ' refreshed, on failure the recorded control gets focus.
    Me.myErrorFocusControl = Nothing
    If Me.MyBindingContext.Position < 0 Then
      Return True
    Else
      Me.EndCurrentEdit()

      Dim tempRow As DataRow = Me.CurrentRow
      'Gibt es einen dümmlichen Fehler?
      Dim result As DataCheckResult = _
          Me.DataAccessor.CheckRowDataIsValid(tempRow, True, Nothing)

      If result = DataCheckResult.Ok Then
        Me.FillRowSequenceList()
        Return True
      Else
        ' Only ErrorInData shows RowError here. Other failing results return False without this
        ' message.
        If result = DataCheckResult.ErrorInData Then
          Me.DisplayErrorMessage(tempRow.RowError)
        End If
        'Datei:Benutzerinnenführung:Felder bedienen:Fokus

        If Not Me.myErrorFocusControl Is Nothing Then
          Me.myErrorFocusControl.Focus()
          If TypeOf Me.myErrorFocusControl Is IFullySelectableControl Then
            DirectCast(Me.myErrorFocusControl, IFullySelectableControl).SelectFullContent()
          End If
        End If
        Return False
      End If
    End If
  End Function

  ''' <summary>
  ''' True only for a current row within range and delete permission.
  ''' </summary>
  Public ReadOnly Property CanDeleteCurrentRow() As Boolean Implements IPositionedTableEditor.CanDeleteCurrentRow
    Get
      With Me.MyBindingContext
        'Datei:UI:Benutzeroberfläche:Aktivierung:löschen
        Return (.Position >= 0 And .Position < .Count) AndAlso _
            Me.CurrentUserPermissions.IsGranted(Operations.DeleteFromFirstTable)
      End With
    End Get
  End Property

  ''' <summary>
  ''' Deletes the current row once RowDeleting handlers allow it and, if the table wants
  ''' confirmation, the user confirms; the message says removal takes effect only after saving.
  ''' Afterwards sequence numbers are compacted, error icons reset and listeners told the new key.
  ''' Returns False with no row, a veto or a cancel.
  ''' </summary>
  Public Function DeleteCurrentRow() As Boolean Implements IPositionedTableEditor.DeleteCurrentRow

    'Datei:Ereignisse:Benutzerdefiniert:DeleteBevor der Benutzerinteraktiv gefragt wird
    Me.CancelCurrentEdit()

    Dim e As ITableEditor.RowDeletingEventArgs
    With Me.MyBindingContext
      If .Position >= 0 And .Position < .Count Then
        e = New ITableEditor.RowDeletingEventArgs
        Me.OnRowDeleting(e)

        If e.IsDeleteAllowed Then
          'Datei:UI:Sprache:Dialogname
          'Sicherheitsabfrage
          Dim confirmation As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "Möchten Sie diesen Datensatz ({0}) löschen?{1}{1}Hinweis: Sie müssen danach Speichern, um tatsächlich zu löschen.", Me.DataForm.Table.FriendlyName, Environment.NewLine)

          'Sicherheitsabfrage anzeigen.

          If Not Me.DataForm.Table.ConfirmDelete OrElse _
             MessageBox.Show(Me, confirmation, _
              "Datensatz löschen", MessageBoxButtons.OKCancel, _
              MessageBoxIcon.Question) = DialogResult.OK Then

            .RemoveAt(.Position)
            Me.CheckSequence()
            Me.SetNavigatorProperties()

            Me.ResetErrorProviders()

            Me.FillRowSequenceList()
            Me.OnDataChanged(EventArgs.Empty)

            'Anzuzeigenden Primärschlüssel in Navigationsobjekte übertragen
            Me.RaiseOnCurrentPrimaryKeyChanged()

            Me.OnCheckSavedState(EventArgs.Empty)
            Me.DefaultFocus()
            Return True
          End If
        End If
      End If
    End With

    Return False
  End Function

  ''' <summary>
  ''' Reading this property also commits pending edits. True for a current row when RowDuplicator
  ''' lets the user duplicate rows of this table.
  ''' </summary>
  Public ReadOnly Property CanDuplicateCurrentRow() As Boolean Implements IPositionedTableEditor.CanDuplicateCurrentRow
    Get
      Me.EndCurrentEdit()
      With Me.MyBindingContext
        Return ((.Position >= 0 AndAlso .Position < .Count AndAlso _
            RowDuplicator.CurrentUserMayDuplicateRow(Me.DataForm.Table, RowDuplicatorPermissionMode.RespectMaxUIPermissionsAndHints)))
      End With
    End Get
  End Property

  ''' <summary>
  ''' Kept by the navigator; ReturnToCallingForm needs its ReferenceBox.
  ''' </summary>
  Public Property ReferenceFieldReturnInfo() As ReferenceFieldReturnInfo _
      Implements IPositionedTableEditor.ReferenceFieldReturnInfo
    Get
      Return Me.cRowNavigator.ReferenceFieldReturnInfo
    End Get
    Set(ByVal value As ReferenceFieldReturnInfo)
      Me.cRowNavigator.ReferenceFieldReturnInfo = value
    End Set
  End Property


  ''' <summary>
  ''' Reading this property commits pending edits; any current row can be merged.
  ''' </summary>
  Public ReadOnly Property CanMergeCurrentRow() As Boolean Implements IPositionedTableEditor.CanMergeCurrentRow
    Get
      Me.EndCurrentEdit()
      With Me.MyBindingContext
        Return (.Position >= 0 AndAlso .Position < .Count)
      End With
    End Get
  End Property

  ''' <summary>
  ''' The wizard returns Guid.Empty when nothing was created. Data is reloaded only for views
  ''' without filter fields; with filter fields DisplayRow raises LoadPrimaryKey to fetch the new
  ''' row. The shared ReferenceDataCache is flushed before the row is shown.
  ''' </summary>
  Public Sub DuplicateCurrentRow() Implements IPositionedTableEditor.DuplicateCurrentRow
    Dim newPrimaryKey As Guid = RowDuplicatorWizard.ShowRowDuplicatorWizard( _
        Me.DataForm.Table, Me.CurrentPrimaryKey)

    If Not newPrimaryKey.Equals(Guid.Empty) Then
      If Not Me.DataForm.View.HasFilterFields Then
        Me.LoadData()
      End If

      ReferenceDataCache.Flush()

      Me.DisplayRow(newPrimaryKey, True)
    End If
  End Sub

  ''' <summary>
  ''' Follows DuplicateCurrentRow, but success comes from InvokeWizard and the row shown afterwards
  ''' is the wizard's TargetPrimaryKey.
  ''' </summary>
  Public Sub MergeCurrentRow() Implements IPositionedTableEditor.MergeCurrentRow
    Dim wizard As New RowMergerWizard(Me.DataForm.Table, Me.CurrentPrimaryKey)

    If Global.MiraRex.ApplicationCreator.WinForms.ApplicationCompleter.DefaultApplicationCompleter.InvokeWizard(wizard) Then
      If Not Me.DataForm.View.HasFilterFields Then
        Me.LoadData()
      End If

      ReferenceDataCache.Flush()

      'Der DisplayRow() muss sicherstellen, dass diese Daten auch anzusehen sind!
      Me.DisplayRow(wizard.TargetPrimaryKey, True)
    End If
  End Sub

  ''' <summary>
  ''' Returning needs both a reference box to return to and a current row with a non-empty key.
  ''' </summary>
  Private Sub cRowNavigator_ReturnToCallingForm(ByVal sender As Object, ByVal e As EventArgs) Handles cRowNavigator.ReturnToCallingForm
    'Solange kein DataRow mit Primärschlüssel vorliegt, kann auch keine ReturnToCallingForm-Aktion stattfinden!
    If Me.ReferenceFieldReturnInfo.ReferenceBox Is Nothing Then
      Return
    End If

    If Me.CurrentPrimaryKey = Guid.Empty Then
      Return
    End If

    Me.OnReturnToCallingForm()
  End Sub

  Protected Sub OnReturnToCallingForm()
    RaiseEvent ReturnToCallingForm(Me, EventArgs.Empty)
  End Sub

  Private Sub IPositionedTableEditor_OnReturnToCallingForm() Implements IPositionedTableEditor.OnReturnToCallingForm
    Me.OnReturnToCallingForm()
  End Sub

  Public Event ReturnToCallingForm As EventHandler Implements IPositionedTableEditor.ReturnToCallingForm

  ''' <summary>
  ''' Insert permission plus either no current row, or a filled current row on a form that is not a
  ''' one-to-one detail form. Example: right after AddNewRow the row is unfilled and the position
  ''' valid, so this is False.
  ''' </summary>
  Public ReadOnly Property CanAddNewRow() As Boolean Implements IPositionedTableEditor.CanAddNewRow
    Get
      Return Me.CurrentUserPermissions.IsGranted(Operations.InsertIntoFirstTable) _
          And ((Me.myCurrentRowIsFilled And Not Me.IsOneToOneDetailForm) _
              OrElse Me.MyBindingContext.Position < 0)
    End Get
  End Property

  ''' <summary>
  ''' The index equals the row count, so the new row goes after all others.
  ''' </summary>
  Public Function AddNewRow() As Boolean Implements IPositionedTableEditor.AddNewRow
    Return Me.AddNewRow(Me.MyDataView.Count)
  End Function

#Region " Daten anzeigen "

  ''' <summary>
  ''' Moves to a view index. Out-of-range indexes fail, optionally with a message; the current index
  ''' succeeds without validation; other moves need CheckAllDataIsValid. Setting Position runs
  ''' HandleNewPrimaryKey through PositionChanged, so only saved state, rules and focus are handled
  ''' here.
  ''' </summary>
  Public Overloads Function DisplayRow(ByVal rowNumber As Integer, _
      ByVal displayNotFoundError As Boolean, ByVal setDefaultFocus As Boolean) As Boolean

    If rowNumber >= 0 And rowNumber < Me.MyBindingContext.Count Then
      If rowNumber = Me.MyBindingContext.Position Then Return True

      If Me.CheckAllDataIsValid Then
        Me.MyBindingContext.Position = rowNumber
        Me.OnCheckSavedState(EventArgs.Empty)
        Me.CallFieldBasedBusinessRules()
        If setDefaultFocus Then
          Me.DefaultFocus()
        End If
        Return True
      End If
    Else
      If displayNotFoundError Then
        Me.DisplayErrorMessage("Dieser Datensatz kann nicht angezeigt werden.")
      End If
    End If
    Return False
  End Function

  ''' <summary>
  ''' Missing rows on a filtered view are loaded once LoadPrimaryKey handlers allow it; on an
  ''' unfiltered view the call with -1 reports not found. A found row is located by scanning the
  ''' DataView, and one outside the view returns False.
  ''' </summary>
  Public Overloads Function DisplayRow(ByVal primaryKey As Guid, _
      ByVal displayNotFoundError As Boolean) As Boolean Implements IPositionedTableEditor.DisplayRow

    Dim foundRow As DataRow
    ' Rows.Find searches by the table's primary key regardless of the DataView's filter or sort.
    foundRow = Me.DataAccessor.Data.Tables(0).Rows.Find(primaryKey)
    If foundRow Is Nothing Then
      If Me.DataForm.View.HasFilterFields Then
        Dim args As New IPositionedTableEditor.LoadPrimaryKeyEventArgs(primaryKey)
        Me.OnLoadPrimaryKey(args)
        If args.Allowed Then
          Me.DataAccessor.LoadData(False, primaryKey)
          Me.OnCheckSavedState(EventArgs.Empty)
          Me.FillRowSequenceList()
          Me.CallFieldBasedBusinessRules()
          Me.DefaultFocus()
          Return True
        End If
      Else
        Return Me.DisplayRow(-1, displayNotFoundError, True)
      End If
    Else
      Dim counter As Integer = 0
      For Each drv As DataRowView In Me.MyDataView
        If drv.Row Is foundRow Then
          Return Me.DisplayRow(counter, displayNotFoundError, True)
        End If
        counter += 1
      Next
    End If

    Return False
  End Function

  ''' <summary>
  ''' Shows several keys in turn, skipping Guid.Empty; missing keys are loaded as in DisplayRow, and
  ''' the editor ends on the last key that was shown. A refused load or failed move returns False at
  ''' once, and a missing key on an unfiltered view returns the not-found result.
  ''' </summary>
  Public Function DisplayRows(ByVal primaryKeys As Guid(), ByVal displayNotFoundError As Boolean) As Boolean Implements IPositionedTableEditor.DisplayRows
    Dim foundRow As DataRow
    For Each primaryKey As Guid In primaryKeys
      If Not primaryKey.Equals(Guid.Empty) Then
        foundRow = Me.DataAccessor.Data.Tables(0).Rows.Find(primaryKey)
        If foundRow Is Nothing Then
          If Me.DataForm.View.HasFilterFields Then
            Dim args As New IPositionedTableEditor.LoadPrimaryKeyEventArgs(primaryKey)
            Me.OnLoadPrimaryKey(args)

            If args.Allowed Then
              Me.DataAccessor.LoadData(True, primaryKey)
              Me.OnCheckSavedState(EventArgs.Empty)
              foundRow = Me.DataAccessor.Data.Tables(0).Rows.Find(primaryKey)
            Else
              Return False
            End If
          Else
            Return Me.DisplayRow(-1, displayNotFoundError, True)
          End If
        End If

        If Not foundRow Is Nothing Then
          Dim counter As Integer = 0
          For Each drv As DataRowView In Me.MyDataView
            If drv.Row Is foundRow Then
              If Not Me.DisplayRow(counter, displayNotFoundError, True) Then
                Return False
              End If
            Else
              counter += 1
            End If
          Next
        End If
      End If
    Next

    Me.FillRowSequenceList()
    Me.CallFieldBasedBusinessRules()
    Me.SetNavigatorProperties()
    Me.DefaultFocus()
    Return True
  End Function

  ''' <summary>
  ''' Opens the find dialog for the first table, offering a new row when one may be added; a
  ''' cancelled search changes nothing.
  ''' </summary>
  Public Sub FindRowInteractive()
    Dim result As FindResult = _
    FindDialog.FindPrimaryKey(Me.ApplicationCompleter, Me.DataForm.View.ViewParts(0).ViewTables(0).Table, Me.CanAddNewRow, Me.DetailReferenceField, Me.DetailReferenceValue)

    Select Case result.ResultType
      Case FindResult.FindResultType.KeyFound
        Me.DisplayRow(result.FoundPrimaryKey, True)

      Case FindResult.FindResultType.NewRowRequested
        'Neuen Datensatz anzeigen.
        Me.AddNewRow()

      Case FindResult.FindResultType.Canceled
    End Select
  End Sub

#End Region

  ''' <summary>
  ''' Takes column 0 of the current row as the Guid key; Guid.Empty means no current row.
  ''' </summary>
  Public ReadOnly Property CurrentPrimaryKey() As Guid _
      Implements IPositionedTableEditor.CurrentPrimaryKey
    Get
      If Me.MyBindingContext.Position >= 0 Then
        Dim current As Object = Me.MyBindingContext.Current
        If Not current Is Nothing Then
          Return DirectCast(DirectCast(current, DataRowView).Item(0), Guid)
        End If
      End If

      Return Guid.Empty
    End Get
  End Property

  Public ReadOnly Property CurrentRow() As DataRow Implements IPositionedTableEditor.CurrentRow
    Get
      If Me.MyBindingContext.Position >= 0 Then
        Dim current As Object = Me.MyBindingContext.Current
        If Not current Is Nothing Then
          Return CType(current, DataRowView).Row
        End If
      End If

      Return Nothing
    End Get
  End Property

  ''' <summary>
  ''' Defaults to 128 scaled pixels. Content height is myMaxY plus the navigator plus any 3D border;
  ''' smaller values are raised to the default unless the hint asks for MinimalSize, and
  ''' IgnorePreferredHeight returns the default directly. Example: myMaxY 60 and navigator 25 give
  ''' 85, reported as the scaled 128.
  ''' </summary>
  Public Overrides ReadOnly Property PreferredHeight(ByVal realize As Boolean) As Integer
    Get
      'Zurück, wenn Standardwert festgesetzt werden soll (Voreinstellung)
      Dim defaultValue As Integer = VisualStyleForm.ScaleForUser(128)

      Dim hint As DataFormBaseLayoutHint = DataFormBaseLayoutHint.Find(Me.DataForm.Hints)

      'Wenn entsprechender Hinweis vorhanden ist
      If hint Is Nothing OrElse Not hint.HeightPreference = DataFormBaseLayoutHint.SizePreference.IgnorePreferredHeight Then
        'Hier werden die Abmessungen des Inhalts ermittelt. Diese sind in der 
        'Eigenschaft Height von cMainPanel hinterlegt
        Dim minHeight As Integer = _
            Me.myMaxY + Me.cRowNavigator.Height

        If cMainPanel.BorderStyle = BorderStyle.Fixed3D Then
          minHeight += SystemInformation.Border3DSize.Height
        End If

        'Wenn eigentliche Höhe kleiner als Standardwert....
        If (minHeight < defaultValue) AndAlso (hint Is Nothing OrElse Not hint.HeightPreference = DataFormBaseLayoutHint.SizePreference.MinimalSize) Then
          'Setze die Höhe auf Standardhöhe
          Return defaultValue
        Else
          'Benutze eigentlich erforderliche Höhe
          Return minHeight
        End If
      Else
        Return defaultValue
      End If
    End Get
  End Property

  ''' <summary>
  ''' Also stores the list width and content width for the Resize handler. The result is myMaxX plus
  ''' the panel's left offset plus any 3D border, e.g. 350 + 200 = 550 before the border.
  ''' </summary>
  Public Overrides ReadOnly Property PreferredWidth(ByVal realize As Boolean) As Integer
    Get
      'Lies die beiden Teilbreiten
      Me.myPreferredWidthLeft = Me.cRowSequenceList.Width
      Me.myPreferredWidthRight = Me.myMaxX

      'Rechne die Breite aus dem Inhalt aus
      Dim minWidth As Integer = Me.myMaxX + Me.cMainPanel.Left

      If cMainPanel.BorderStyle = BorderStyle.Fixed3D Then
        minWidth += SystemInformation.Border3DSize.Width
      End If

      Return minWidth
    End Get
  End Property

#Region " Data Handling "

  ''' <summary>
  ''' After the base reload the list and field rules follow the new data.
  ''' </summary>
  Public Overrides Sub LoadData()
    MyBase.LoadData()
    Me.FillRowSequenceList()
    Me.CallFieldBasedBusinessRules()
  End Sub

  ''' <summary>
  ''' Loads rows for a new master key. If the load did not already run HandleNewPrimaryKey through a
  ''' position change, it runs here; then the first row is selected, which triggers the handler
  ''' again, or else navigator and list are refreshed directly.
  ''' </summary>
  Public Overrides Sub LoadDetailData(ByVal foreignKey As Guid)
    Me.myNewPrimaryKeyHandled = False

    MyBase.LoadDetailData(foreignKey)
    If Not myNewPrimaryKeyHandled Then
      HandleNewPrimaryKey()
    End If

    If Me.MyBindingContext.Count > 0 And Me.MyBindingContext.Position <> 0 Then
      Me.MyBindingContext.Position = 0
    Else
      Me.SetNavigatorProperties()
      Me.FillRowSequenceList()
    End If
    Me.CallFieldBasedBusinessRules()
  End Sub

  ''' <summary>
  ''' Reaction to each position change: marks the row filled, syncs the navigator, clears error
  ''' icons, reapplies edit permissions, runs rules for a current row, announces the key and moves
  ''' the list selection with its events muted.
  ''' </summary>
  Private Sub HandleNewPrimaryKey()
    Me.myCurrentRowIsFilled = True
    Me.SetNavigatorProperties()
    Me.ResetErrorProviders()
    Me.EnableEditableControls()
    If Not Me.MyBindingContext.Position < 0 Then
      Me.DataAccessor.CallFieldBasedBusinessRules(Me.CurrentRow)
    End If

    Me.RaiseOnCurrentPrimaryKeyChanged()

    If Me.myUseRowSequence Then
      Me.FillRowSequenceList()
      Me.myIgnoreRowSequenceEvent = True
      Me.cRowSequenceList.SelectedIndex = Me.MyBindingContext.Position
      Me.myIgnoreRowSequenceEvent = False
    End If

    myNewPrimaryKeyHandled = True
  End Sub

#Region " Push/Pop CurrentPrimaryKey "

  ''' <summary>
  ''' A single slot, not a stack: a second push overwrites the first, and Pop clears it after
  ''' showing the key without a not-found message.
  ''' </summary>
  Private myPushedPrimaryKey As Guid = Guid.Empty
  Public Sub PushCurrentPrimaryKey() Implements IPositionedTableEditor.PushCurrentPrimaryKey
    myPushedPrimaryKey = Me.CurrentPrimaryKey
  End Sub
  Public Sub PopCurrentPrimaryKey() Implements IPositionedTableEditor.PopCurrentPrimaryKey
    If Not myPushedPrimaryKey.Equals(Guid.Empty) Then
      DisplayRow(myPushedPrimaryKey, False)
      myPushedPrimaryKey = Guid.Empty
    End If
  End Sub

#End Region

#Region " Navigation per BaseForm "

  ''' <summary>
  ''' Behandelt die Anforderung einer durch einen übergeordneten Formular-Aufruf erzeugten Navigation.
  ''' </summary>
  ''' <param name="command">Enthält die Navigationsanforderung des Anwenders</param>
  ''' <returns>Wahrheitswert, ob Datensatz angezeigt werden konnte, oder nicht (z.B. bei Ablehnung der Bestätigungsabfrage)
  ''' </returns>
  Public Overloads Function TryRowCommand(ByVal command As RowCommand) As Boolean Implements IPositionedTableEditor.TryRowCommand
    ' Commits edits and takes focus off the editing control before navigating. Previous on the
    ' first row asks for -1 and Next on the last asks for Count, and both fail silently because no
    ' message is requested.
    Me.EndCurrentEdit()
    Me.cSplitter.Focus()

    Select Case command
      Case RowCommand.NavigateToFirstRow
        'Erster Datensatz
        Return Me.DisplayRow(0, False, True)
      Case RowCommand.NavigateToLastRow
        'Letzter Datensatz
        Return Me.DisplayRow(Me.MyBindingContext.Count - 1, False, True)
      Case RowCommand.NavigateToPreviousRow
        'Ein Datensatz zurück
        Return Me.DisplayRow(Me.MyBindingContext.Position - 1, False, True)
      Case RowCommand.NavigateToNextRow
        'Ein Datensatz vor
        Return Me.DisplayRow(Me.MyBindingContext.Position + 1, False, True)
      Case RowCommand.NavigateToNewRow
        Return Me.AddNewRow()
      Case RowCommand.RemoveCurrentRow
        Return Me.DeleteCurrentRow()
      Case Else
        Return False
    End Select
  End Function
#End Region

  ''' <summary>
  ''' After the base class finishes, AfterSaveInTransaction calculators run on the current row
  ''' inside the same transaction.
  ''' </summary>
  Public Overrides Sub FinishSaving(ByVal transaction As System.Data.IDbTransaction, ByVal tablesModifiedByBusinessRules As ObjectSet(Of Table))
    MyBase.FinishSaving(transaction, tablesModifiedByBusinessRules)

    Me.Accessor.InvokeRuntimeCalculators(transaction, _
        RuntimeCalculatorInvocations.AfterSaveInTransaction, Me.CurrentRow)
  End Sub

  ''' <summary>
  ''' AfterSaveAfterTransaction calculators run whether or not exception is set, without a transaction.
  ''' </summary>
  Public Overrides Sub FinishSavingAfterTransaction(ByVal tablesModifiedByBusinessRules As ObjectSet(Of Table), ByVal exception As System.Exception)
    MyBase.FinishSavingAfterTransaction(tablesModifiedByBusinessRules, exception)

    Me.Accessor.InvokeRuntimeCalculators(Nothing, _
        RuntimeCalculatorInvocations.AfterSaveAfterTransaction, Me.CurrentRow)
  End Sub

  Public Overrides Sub ReloadReferenceData()
    'Wichtig!!! Bei Neubefüllen der Referenzdaten im Hintergrund auch den DynamicFieldCache
    'löschen, da ansonsten keine evtl. verweisenden Anzeigefelder an anderen Felder durch Anwender
    'aktualisiert werden!
    Me.DataForm.Table.InvalidateDynamicFieldCaches()
    ' Mapped controls implementing IReferenceControl reload their reference data; other controls
    ' are left as they are.
    For Each referenceControl As IReferenceControl In Me.myEditableControlsByField.Values.OfType(Of IReferenceControl)()
      referenceControl.ReloadReferenceData()
    Next
  End Sub

#Region " Error Handling "

  ''' <summary>
  ''' Besides the base clearing, all error icons go and both row flags reset, so the next load
  ''' starts unfilled and unhandled.
  ''' </summary>
  Public Overloads Overrides Sub ClearData(ByVal prepareForCachingForm As Boolean)
    MyBase.ClearData(prepareForCachingForm)
    Me.myErrorProvider.Clear()
    Me.myCurrentRowIsFilled = False
    Me.myNewPrimaryKeyHandled = False
  End Sub

#End Region

#End Region

End Class
