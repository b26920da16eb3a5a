' Shows a modal search form for one table: it builds one input row per searchable filter field and
' per find-view supplement, turns the filled inputs into a SearchCriteriaCollection, loads
' matching rows into a grid and hands back a FindResult. The constructors route into NewInternal,
' which lays out the criteria rows; Load then clears the inputs and applies any search template,
' and an Idle handler can start the search at once. Search, ClearCriteria, GenerateCriteria and
' the copy and sort handlers share myCriteriaControls, mySupplementsByControl, the set of template
' criteria already placed in controls, and myFormattedColumns. The shared Find… and
' GetSelectAccessor functions create the form, show it modally and read Result once it has closed.
Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.HintTypes
Imports MiraRex.ApplicationCreator.SearchCriteriaTypes
Imports MiraRex.Utilities.Collections
Imports MiraRex.WinForms.Controls
Imports MiraRex.WinForms.StandardForms

Public Class FindDialog
    Inherits PersistentAppearanceForm

#Region " Private constants "

    ''' <summary>
    ''' Prefix for the extra text columns that hold formatted display values: raw column "Name" gets
    ''' a twin "Formatted_Name". Sorting and clipboard copy depend on stripping or adding exactly
    ''' this prefix.
    ''' </summary>
    Private Const FormattedPrefix As String = "Formatted" & "_"

#End Region

#Region " Private instance variables "

    Private myApplicationCompleter As ApplicationCompleter
    Private myTable As Table
    Private myResult As FindResult
    ''' <summary>
    ''' Gap in pixels between criteria rows and between label and input, scaled with the form; at a
    ''' scaling factor of 1.5 it is CInt(12) = 12.
    ''' </summary>
    Private myDistance As Integer = CInt(8 * VisualStyleForm.FormScalingFactor)
    ''' <summary>
    ''' Every criteria input in creation order. The first entry receives focus, and the From and To
    ''' halves of a range row share the same Field.
    ''' </summary>
    Private myCriteriaControls As List(Of IDataControl) = New List(Of IDataControl)
    ''' <summary>
    ''' Running top position for the next criteria row inside the criteria panel; each row adds its
    ''' height plus myDistance.
    ''' </summary>
    Private myCurrentY As Integer
    ''' <summary>
    ''' Running bottom of the criteria area, later used as the wanted height of the top panel.
    ''' </summary>
    Private myLowestCriteriaBottom As Integer
    ''' <summary>
    ''' Stays False while the form is still being built, so Resize events raised during setup do not
    ''' size the top panel before myLowestCriteriaBottom is final.
    ''' </summary>
    Private myAllowVerticalAutoSize As Boolean = False
    ''' <summary>
    ''' When True, OK and load-all return a DataAccessor built from the criteria instead of a list
    ''' of primary keys.
    ''' </summary>
    Private myReturnDataAccessor As Boolean = False
    ''' <summary>
    ''' True only while focus sits in a From control whose To partner was empty on entry; while it
    ''' is set, changes to From are mirrored into To.
    ''' </summary>
    Private myCopyFromToFields As Boolean = False
    ''' <summary>
    ''' Visible row limit. Search asks for one extra row so it can tell whether more rows exist.
    ''' </summary>
    Private myMaxRows As Integer = 100
    Private myAllowLoadAllRows As Boolean = False
    ''' <summary>
    ''' Maps each supplement input to its supplement. These inputs are reset to the template default
    ''' and produce supplemental criteria rather than field comparisons.
    ''' </summary>
    Private mySupplementsByControl As New Dictionary(Of IDataControl, FindViewSupplementBase)
    Private mySearchTemplate As FindViewSearchTemplate
    ''' <summary>
    ''' Template criteria whose constants were written into a locked input. GenerateCriteria skips
    ''' them, so they are not added twice.
    ''' </summary>
    Private mySearchTemplateCriteriaRealizedInControls As New ObjectSet(Of SearchCriteriaBase)
    ''' <summary>
    ''' Display fields that received a formatted column in the last successful search. They fix the
    ''' column order and the header row of the clipboard copy.
    ''' </summary>
    Private myFormattedColumns As New List(Of ViewField)
    ''' <summary>
    ''' Set whenever a grouping band is added; supplement rows read it to decide whether an empty
    ''' spacer band must close the previous group.
    ''' </summary>
    Private myWasGroupingAdded As Boolean

#End Region

#Region " ""Special"" DataGridView "

    ''' <summary>
    ''' Grid in which Enter or Return clicks the form's AcceptButton instead of moving to the next
    ''' row, so after a search Enter confirms the selection. Both overrides are needed because the
    ''' key can arrive through either the dialog-key or the grid-key path. The form must have an
    ''' AcceptButton set, which ClearCriteria always does.
    ''' </summary>
    Protected Class SpecialDataGridView
        Inherits DataGridView

        Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
            If keyData = Keys.Enter Or keyData = Keys.Return Then
                FindForm.AcceptButton.PerformClick()
                Return True
            Else
                Return MyBase.ProcessDialogKey(keyData)
            End If
        End Function

        Protected Overrides Function ProcessDataGridViewKey(ByVal e As KeyEventArgs) As Boolean
            If e.KeyData = Keys.Enter Or e.KeyData = Keys.Return Then
                FindForm.AcceptButton.PerformClick()
                Return True
            Else
                Return MyBase.ProcessDataGridViewKey(e)
            End If
        End Function

    End Class

#End Region

#Region " Private methods "

#Region " NewInternal "

    ''' <summary>
    ''' Common body of the parameterised constructors. InitializeComponent must run first so the
    ''' designer controls exist. It then checks the arguments, stores state, scales the form, sets
    ''' up buttons and shortcuts, builds the criteria rows, and only then allows vertical auto-size
    ''' before restoring the saved appearance.
    ''' </summary>
    Private Sub NewInternal( _
      ByVal applicationCompleter As ApplicationCompleter, _
      ByVal table As Table, _
      ByVal allowNew As Boolean, _
      ByVal detailReferenceField As ReferenceField, _
      ByVal detailReferenceValue As System.Guid, _
      ByVal returnAccessor As Boolean, _
      ByVal allowLoadAllRows As Boolean, _
      ByVal searchTemplate As FindViewSearchTemplate)

        InitializeComponent()

        myAllowLoadAllRows = allowLoadAllRows

        If applicationCompleter Is Nothing Then Throw New ArgumentNullException("applicationCompleter")
        If table Is Nothing Then Throw New ArgumentNullException("table")
        ' Detail field and value must be given together. Nothing with Guid.Empty is the plain
        ' case; a field with Guid.Empty, or a non-empty Guid without a field, throws
        ' ArgumentException. Guid is a value type, so the non-short-circuit And/Or is harmless
        ' here.
        If (detailReferenceField Is Nothing And Not detailReferenceValue.Equals(Guid.Empty)) Or (detailReferenceValue.Equals(Guid.Empty) And Not detailReferenceField Is Nothing) Then Throw New ArgumentException("DetailReferenceField und detailReferenceValue müssen zusammen angegeben werden.")
        If Not searchTemplate Is Nothing Then
            ' Reference comparison: the template must carry the very same Table object that is
            ' being searched.
            If searchTemplate.Table IsNot table Then Throw New ArgumentException("The searchTemplate must match the table.")
        End If

        myApplicationCompleter = applicationCompleter
        myTable = table
        mySearchTemplate = searchTemplate
        myReturnDataAccessor = returnAccessor

        ScaleFormToScaleFactor()

        ' Grid width follows the bottom panel after scaling.
        cGridResults.Width = cPanelBottom.Width

        Text = table.FriendlyName & " suchen"

        ' New is allowed only if the caller asks for it, the table has an edit view, the current
        ' user is granted InsertIntoFirstTable, and the table's MaxUIOperations bit mask contains
        ' that flag.
        If allowNew Then
            If table.EditView Is Nothing Then
                allowNew = False
            Else
                ' Bit test example: if MaxUIOperations lacks the InsertIntoFirstTable bit, the And
                ' yields 0, which differs from the flag, so New is disabled.
                allowNew = table.EditView.GetCurrentUserPermissions(applicationCompleter.RoleMembershipChecker).IsGranted(Operations.InsertIntoFirstTable) AndAlso (table.MaxUIOperations And Operations.InsertIntoFirstTable) = Operations.InsertIntoFirstTable
            End If
        End If
        cButtonAddNewRow.Enabled = allowNew

        ' Positions the bottom buttons and sets grid multi-select before the shortcut generator
        ' sees them.
        ConfigureLoadAllRows(allowLoadAllRows)

        ' Only buttons that can actually be used get keyboard shortcuts; New and load-all are
        ' added only when allowed.
        With ShortcutGenerator
            .Add(cButtonSearch)
            .Add(cButtonOK)
            .Add(cButtonClearCriteria)
            .Add(cButtonCopy)
            If allowNew Then .Add(cButtonAddNewRow)
            If allowLoadAllRows Then .Add(cButtonLoadAllRows)
        End With

        ' Seeds the running bottom with the Clear Criteria button's bottom edge. The criteria
        ' builders only raise it, never lower it.
        myLowestCriteriaBottom = cButtonClearCriteria.Top + cButtonClearCriteria.Height

        ' lowestBottom is passed ByRef, so this call raises myLowestCriteriaBottom to the bottom
        ' of the lowest criteria control.
        CreateCriteriaControls(table, applicationCompleter, detailReferenceField, detailReferenceValue, myLowestCriteriaBottom)

        ' Adds a bottom margin of two gaps plus 4 pixels; with myDistance 8 that is 20 pixels.
        myLowestCriteriaBottom += 2 * myDistance + 4

        ' From here on Resize may size the top panel, because the criteria height is now known.
        myAllowVerticalAutoSize = True

        RestoreAppearance()

        ' Runs after RestoreAppearance because restoring the saved size can change ClientSize,
        ' which sets the two-thirds cap.
        VerticalAutoSize()

        ShortcutGenerator.StartFindingShortcuts()

    End Sub

#End Region

#Region " Create criteria controls "

    ''' <summary>
    ''' Doubles every ampersand so the label shows it literally instead of as a mnemonic marker:
    ''' "A&amp;B" becomes "A&amp;&amp;B".
    ''' </summary>
    Private Function LabelText(ByVal vf As ViewField) As String
        Return vf.FriendlyName.Replace("&", "&&")
    End Function

    ''' <summary>
    ''' Width of the shared label column: the widest text among the searchable user filter fields of
    ''' the first view part and among all supplements, so that every input starts at the same x.
    ''' Returns 0 when there are none. Hidden fields and the detail reference field are measured as
    ''' well, even if they never get a row.
    ''' </summary>
    Private Function CalculatedLabelWidth(ByVal table As Table) As Integer

        Dim width As Integer = 0
        Dim currentWidth As Integer

        ' Criteria
        For Each vt As ViewTable In table.FindView.ViewParts(0).ViewTables
            For Each vf As ViewField In vt.FilterFields
                If vf.IsUserField AndAlso vf.Field.IsSearchable AndAlso vf.Field.UseForSearching Then
                    currentWidth = ControlCreatorBase.TextControlWidth(LabelText(vf))
                    If currentWidth > width Then width = currentWidth
                End If
            Next
        Next

        ' Supplements
        For Each supplement As FindViewSupplementBase In table.FindView.Supplements
            currentWidth = ControlCreatorBase.TextControlWidth(supplement.FriendlyName.Replace("&", "&&"))
            If currentWidth > width Then width = currentWidth
        Next

        ' Done.
        Return width

    End Function

    ''' <summary>
    ''' Raises lowestBottom to the control's bottom edge when that edge is lower; never decreases
    ''' it.
    ''' </summary>
    Private Sub CheckLowestBottom(ByVal ctrl As Control, ByRef lowestBottom As Integer)
        If ctrl.Top + ctrl.Height > lowestBottom Then lowestBottom = ctrl.Top + ctrl.Height
    End Sub

    ''' <summary>
    ''' Asks each control creator in turn, and the first one that produces a control wins. A fresh
    ''' ControlCreatorInfo is made per creator so one creator's output cannot leak into the next.
    ''' With an explicit width, the control keeps that width and the ByRef width is raised so the
    ''' caller can widen the panel; otherwise it fills width. Returns Nothing and adds nothing when
    ''' no creator yields a control.
    ''' </summary>
    Private Function AddCriteriaControl( _
      ByVal targetContainer As Control, _
      ByVal viewField As ViewField, _
      ByVal applicationCompleter As ApplicationCompleter, _
      ByVal left As Integer, _
      ByRef width As Integer, _
      ByVal nameSuffix As String, _
      ByVal isDetailReferenceField As Boolean, _
      ByRef lowestBottom As Integer) _
    As Control

        Dim ccInfo As ControlCreatorInfo
        For Each cc As ControlCreatorBase In applicationCompleter.ControlCreators

            ccInfo = New ControlCreatorInfo(viewField.Field, Not isDetailReferenceField, isDetailReferenceField, False)
            ccInfo.Usage = ControlUsage.SearchDialog
            cc.CreateControl(ccInfo)

            If Not ccInfo.Control Is Nothing Then
                ' Every created control is assumed to implement IDataControl; any other control
                ' makes this cast throw InvalidCastException.
                CType(ccInfo.Control, IDataControl).Field = viewField.Field
                With ccInfo.Control
                    .Left = left
                    If ccInfo.WidthStyle = ControlCreatorInfo.SizeStyle.Explicit Then
                        If ccInfo.ExplicitWidth > width Then width = ccInfo.ExplicitWidth
                        .Width = ccInfo.ExplicitWidth
                    Else
                        .Width = width
                    End If
                    .Top = myCurrentY
                    .Name = viewField.Field.Name & nameSuffix
                End With
                CheckLowestBottom(ccInfo.Control, lowestBottom)
                myCriteriaControls.Add(CType(ccInfo.Control, IDataControl))

                targetContainer.Controls.Add(ccInfo.Control)
                ' Entering any criteria input makes Search the default button again (see
                ' CriteriaControlEnterEventHandler).
                AddHandler ccInfo.Control.Enter, AddressOf CriteriaControlEnterEventHandler

                Return ccInfo.Control
            End If

        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Places a dotted label at x = 0 on the current row with the shared label width, and raises
    ''' lowestBottom to its bottom. The detail reference row is not registered with the shortcut
    ''' generator.
    ''' </summary>
    <SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
    Private Function AddLabel( _
      ByRef lowestBottom As Integer, _
      ByVal labelWidth As Integer, _
      ByVal isDetailReference As Boolean, _
      ByVal controlName As String, _
      ByVal controlText As String) _
    As FullSelectLabel

        Dim lbl As New FullSelectLabel
        VisualStyleForm.ScaleControlToScaleFactor(lbl)
        With CType(lbl, Label)
            .Text = controlText
            .Name = controlName
        End With
        With lbl
            .FilledWithPoints = True
            .Left = 0
            .Top = myCurrentY
            .Width = labelWidth
        End With
        CheckLowestBottom(lbl, lowestBottom)
        cPanelCriteria.Controls.Add(lbl)
        If Not isDetailReference Then ShortcutGenerator.Add(lbl)

        Return lbl

    End Function

    ''' <summary>
    ''' Convenience overload that names the label after the field plus "Label" and escapes
    ''' ampersands in the text.
    ''' </summary>
    Private Function AddLabel( _
      ByRef lowestBottom As Integer, _
      ByVal labelWidth As Integer, _
      ByVal isDetailReference As Boolean, _
      ByVal vf As ViewField) _
    As FullSelectLabel

        Return AddLabel( _
          lowestBottom, _
          labelWidth, _
          isDetailReference, _
          vf.Field.Name & "Label", _
          LabelText(vf))

    End Function

    ''' <summary>
    ''' Adds a full-width band across the criteria panel that stays anchored left and right. Only a
    ''' non-empty text gets a background colour, so String.Empty gives a plain spacer row. It moves
    ''' myCurrentY below the band and records that a grouping exists.
    ''' </summary>
    <SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
    Private Sub AddGrouping(ByVal text As String, ByVal lowestBottom As Integer)
        Dim lbl As New Label
        VisualStyleForm.ScaleControlToScaleFactor(lbl)
        lbl.Text = text
        If text.Length > 0 Then
            ' Chooses the band colour according to whether visual styles are in use.
            If EnvironmentChecker.UseVisualStyles Then
                lbl.BackColor = SystemColors.ActiveBorder
            Else
                lbl.BackColor = SystemColors.ControlDark
            End If
        End If
        lbl.TextAlign = ContentAlignment.MiddleCenter
        lbl.Top = myCurrentY
        lbl.Width = cPanelCriteria.Width
        lbl.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        CheckLowestBottom(lbl, lowestBottom)
        cPanelCriteria.Controls.Add(lbl)
        myCurrentY += lbl.Height + myDistance
        myWasGroupingAdded = True
    End Sub

    ''' <summary>
    ''' Looks for the first FieldGroupingHint on the main hintable and, if none is found there, on
    ''' the alternative one. Adds a band with the hint's text and returns True, or returns False
    ''' without adding anything.
    ''' </summary>
    Private Function AddGrouping(ByVal mainHintable As IHintable, ByVal alternativeHintable As IHintable, ByRef lowestBottom As Integer) As Boolean
        Dim groupingHint As FieldGroupingHint = Nothing
        If Not mainHintable Is Nothing Then
            groupingHint = mainHintable.Hints.FindFirst(Of FieldGroupingHint)()
        End If
        If groupingHint Is Nothing AndAlso Not alternativeHintable Is Nothing Then
            groupingHint = alternativeHintable.Hints.FindFirst(Of FieldGroupingHint)()
        End If
        If groupingHint Is Nothing Then
            Return False
        Else
            AddGrouping(groupingHint.Text, lowestBottom)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Builds the row for one filter field. Non-user, non-searchable, not-for-search and hidden
    ''' fields are skipped. The row is also skipped unless the field's detail-reference status
    ''' matches detailReferenceOnly, which is how the driver puts the detail reference row first.
    ''' Range fields other than enumerations get a From – To pair in a flow panel; every other field
    ''' gets one input through AddCriteriaControl.
    ''' </summary>
    <SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
    Private Sub CreateCriteriaControls( _
      ByVal table As Table, _
      ByVal applicationCompleter As ApplicationCompleter, _
      ByVal detailReferenceField As ReferenceField, _
      ByVal detailReferenceValue As System.Guid, _
      ByVal detailReferenceOnly As Boolean, _
      ByRef lowestBottom As Integer, _
      ByRef minCriteriaPanelWidth As Integer, _
      ByVal vf As ViewField)

        Dim labelWidth As Integer = CalculatedLabelWidth(table)
        ' Input width is what remains beside the label column: for a 400-pixel panel and a
        ' 120-pixel label column it is 280.
        Dim width As Integer = cPanelCriteria.Width - labelWidth

        Dim top As Integer

        If Not vf.IsUserField OrElse Not vf.Field.IsSearchable OrElse Not vf.Field.UseForSearching OrElse vf.Field.UserInterface = Field.UserInterfaceOption.Hidden Then Return

        Dim isDetailReferenceField As Boolean = vf.Field Is detailReferenceField
        ' In the detailReferenceOnly pass every other field returns here, and in the second pass
        ' the detail reference field returns here.
        If Not isDetailReferenceField = detailReferenceOnly Then Return

        Dim mustNotSuppress As Boolean = True
        If Not isDetailReferenceField AndAlso TypeOf vf.Field Is ReferenceField Then
            Dim refField As ReferenceField = CType(vf.Field, ReferenceField)
            If refField.SuppressDisplayForArbitraryRestrictions Then
                ' A reference field flagged SuppressDisplayForArbitraryRestrictions is hidden as
                ' soon as one arbitrary restriction of the table's parent targets its master
                ' table.
                For Each ar As ArbitraryRestriction In table.Parent.ArbitraryRestrictions
                    If ar.Table Is refField.MasterTable Then
                        mustNotSuppress = False
                        Exit For
                    End If
                Next
            End If
        End If

        If Not mustNotSuppress Then Return

        ' Fields of the first view table may also take their grouping hint from the underlying
        ' Field; fields of joined tables use only the view field's own hints.
        If vf.Parent Is table.FindView.FirstViewTable Then
            AddGrouping(vf, vf.Field, lowestBottom)
        Else
            AddGrouping(vf, Nothing, lowestBottom)
        End If

        Dim lbl As FullSelectLabel = AddLabel(lowestBottom, labelWidth, isDetailReferenceField, vf)
        ' top tracks the row height: it starts at the label height and is raised to the tallest
        ' input.
        top = lbl.Height

        Dim criteriaControlBottom As Integer
        Dim ctrl, ctrl2 As Control

        If TypeOf vf.Field Is RangeValidatingField AndAlso Not TypeOf vf.Field Is EnumerationField Then
            ' Enumeration field derives from RangeValidatingField, but this can only be selected programmatically as targets in a list of discrete possibilities.

            Dim fp As New FullSelectFlowLayoutPanel
            fp.FlowDirection = FlowDirection.LeftToRight
            fp.WrapContents = False
            Dim ctrlInfo As ControlCreatorInfo
            Dim fltrBoxWidth As Integer

            ' First.
            ctrlInfo = New ControlCreatorInfo(vf.Field, Not isDetailReferenceField, isDetailReferenceField, False)
            ctrlInfo.Usage = ControlUsage.SearchDialog
            ' If the default creators return no control, the row keeps its label (and any band)
            ' but gets no inputs.
            ctrl = ApplicationCompleter.CreateControlUsingDefaultCreators(ctrlInfo)
            If Not ctrl Is Nothing Then
                ctrl.Name = vf.Field.Name & "From"
                ctrl.Margin = New Padding(0)
                fltrBoxWidth = VisualStyleForm.ScaleForUser(ctrl.Width)
                fp.Controls.Add(ctrl)
                criteriaControlBottom = ctrl.Height
                If criteriaControlBottom > top Then top = criteriaControlBottom
                CType(ctrl, IDataControl).Field = vf.Field
                myCriteriaControls.Add(CType(ctrl, IDataControl))
                ' From and To share the copy handler. It copies only while myCopyFromToFields is
                ' True, and that flag is set only on entering a From control.
                AddHandler CType(ctrl, IDataControl).DatabaseValueChanged, AddressOf CriteriaFromControlDatabaseValueChangedEventHandler
                AddHandler ctrl.Enter, AddressOf CriteriaControlEnterEventHandler
                AddHandler ctrl.Leave, AddressOf CriteriaFromControlLeaveEventHandler

                ' Label.
                lbl = New FullSelectLabel
                With lbl
                    .Text = "-"
                    .TextAlign = ContentAlignment.MiddleLeft
                    .Name = vf.Field.Name & "Between"
                    .AutoSize = True
                End With
                VisualStyleForm.ScaleFonts(lbl, False)
                fp.Controls.Add(lbl)

                ' Second.
                ctrlInfo = New ControlCreatorInfo(vf.Field, Not isDetailReferenceField, isDetailReferenceField, False)
                ctrlInfo.Usage = ControlUsage.SearchDialog
                ctrl2 = ApplicationCompleter.CreateControlUsingDefaultCreators(ctrlInfo)
                ' The To control is assumed to be created whenever the From control was, since
                ' both use the same creator info.
                ctrl2.Name = vf.Field.Name & "To"
                ctrl2.Margin = New Padding(0)
                fp.Controls.Add(ctrl2)
                CType(ctrl2, IDataControl).Field = vf.Field
                myCriteriaControls.Add(CType(ctrl2, IDataControl))
                AddHandler CType(ctrl2, IDataControl).DatabaseValueChanged, AddressOf CriteriaFromControlDatabaseValueChangedEventHandler
                AddHandler ctrl2.Enter, AddressOf CriteriaControlEnterEventHandler
                AddHandler ctrl2.Leave, AddressOf CriteriaFromControlLeaveEventHandler

                ' Combined panel.
                fp.Left = labelWidth
                fp.Top = myCurrentY
                fp.Padding = New Padding(0)
                fp.Margin = New Padding(0)
                ' GrowAndShrink makes the flow panel exactly as wide as the pair, and that width
                ' feeds minCriteriaPanelWidth below.
                fp.AutoSize = True
                fp.AutoSizeMode = AutoSizeMode.GrowAndShrink
                fp.Name = vf.Field.Name & "FlowPanel"
                cPanelCriteria.Controls.Add(fp)

                ' Keeps the widest range pair seen so far as the minimum width for later
                ' single-input rows.
                minCriteriaPanelWidth = System.Math.Max(minCriteriaPanelWidth, fp.Width)
                CheckLowestBottom(fp, lowestBottom)
            End If

        Else ' If TypeOf vf.Field Is RangeValidatingField AndAlso Not TypeOf vf.Field Is EnumerationField

            ' Widens single inputs so they line up with the widest row so far: with a minimum of
            ' 500, a label column of 120 and a gap of 8, width becomes 372.
            If minCriteriaPanelWidth > labelWidth + myDistance + width Then
                width = minCriteriaPanelWidth - labelWidth - myDistance
            End If
            ctrl = AddCriteriaControl( _
              cPanelCriteria, vf, applicationCompleter, labelWidth, width, _
              String.Empty, isDetailReferenceField, lowestBottom)
            If Not ctrl Is Nothing Then
                ' Right anchoring lets single inputs stretch when the form is widened.
                ctrl.Anchor = ctrl.Anchor Or AnchorStyles.Right
                If labelWidth + myDistance + width > minCriteriaPanelWidth Then minCriteriaPanelWidth = labelWidth + myDistance + width
                If isDetailReferenceField Then
                    ' The detail reference input starts preset to the fixed key value that was
                    ' passed in.
                    CType(ctrl, IDataControl).DatabaseValue = detailReferenceValue
                End If
                criteriaControlBottom = ctrl.Height
                If criteriaControlBottom > top Then top = criteriaControlBottom
            End If

        End If ' If TypeOf vf.Field Is RangeValidatingField AndAlso Not TypeOf vf.Field Is EnumerationField Else ...

        ' Moves to the next row: a tallest element of 23 pixels with a gap of 8 advances
        ' myCurrentY by 31.
        myCurrentY += top + myDistance

    End Sub

    ''' <summary>
    ''' Builds rows for all filter fields of the first view part in their preferred order. It is
    ''' used for the detail-reference-only pass.
    ''' </summary>
    Private Sub CreateCriteriaControls( _
      ByVal table As Table, _
      ByVal applicationCompleter As ApplicationCompleter, _
      ByVal detailReferenceField As ReferenceField, _
      ByVal detailReferenceValue As System.Guid, _
      ByVal detailReferenceOnly As Boolean, _
      ByRef lowestBottom As Integer, _
      ByRef minCriteriaPanelWidth As Integer)

        For Each vf As ViewField In table.FindView.ViewParts(0).FilterFieldsInPreferredOrder
            CreateCriteriaControls( _
              table, applicationCompleter, detailReferenceField, detailReferenceValue, detailReferenceOnly, _
              lowestBottom, minCriteriaPanelWidth, vf)
        Next

    End Sub

    ''' <summary>
    ''' Builds the row for one supplement: optional band, label, then the input from the first
    ''' creator that yields a control, which is recorded in mySupplementsByControl. Because VB And
    ''' does not short-circuit, AddGrouping runs for every supplement, so a supplement's own hint
    ''' always adds its band. The empty spacer is added only when an earlier band exists and neither
    ''' the supplement nor its template has a hint.
    ''' </summary>
    Private Sub CreateCriteriaControls( _
      ByVal applicationCompleter As ApplicationCompleter, _
      ByVal table As Table, _
      ByRef lowestBottom As Integer, _
      ByRef minCriteriaPanelWidth As Integer, _
      ByVal supplement As FindViewSupplementBase)

        Dim labelWidth As Integer = CalculatedLabelWidth(table)
        Dim width As Integer = cPanelCriteria.Width - labelWidth

        If myWasGroupingAdded And Not AddGrouping(supplement, supplement.Template, lowestBottom) Then
            AddGrouping(String.Empty, lowestBottom)
            myWasGroupingAdded = False
        End If

        Dim lbl As FullSelectLabel = AddLabel(lowestBottom, labelWidth, False, supplement.Name & "Label", supplement.FriendlyName.Replace("&", "&&"))

        For Each cc As ControlCreatorBase In applicationCompleter.ControlCreators

            Dim ccInfo As New ControlCreatorInfo(supplement.Template, True, False, False)
            ccInfo.Usage = ControlUsage.SearchDialog
            cc.CreateControl(ccInfo)

            If Not ccInfo.Control Is Nothing Then
                CType(ccInfo.Control, IDataControl).Field = supplement.Template
                ' The supplement input width is raised to minCriteriaPanelWidth when that value is
                ' larger.
                If minCriteriaPanelWidth > width Then width = minCriteriaPanelWidth
                With ccInfo.Control
                    .Left = labelWidth
                    ' An explicit creator width wider than the whole form widens the form itself;
                    ' the input still gets width.
                    If ccInfo.WidthStyle = ControlCreatorInfo.SizeStyle.Explicit And ccInfo.ExplicitWidth > Me.Width Then Me.Width = ccInfo.ExplicitWidth
                    .Width = width
                    .Top = myCurrentY
                    .Name = supplement.Name
                End With
                CheckLowestBottom(ccInfo.Control, lowestBottom)
                myCriteriaControls.Add(CType(ccInfo.Control, IDataControl))
                cPanelCriteria.Controls.Add(ccInfo.Control)
                AddHandler ccInfo.Control.Enter, AddressOf CriteriaControlEnterEventHandler
                ccInfo.Control.Anchor = ccInfo.Control.Anchor Or AnchorStyles.Right

                Dim criteriaControlBottom As Integer = ccInfo.Control.Height
                If lbl.Height > criteriaControlBottom Then criteriaControlBottom = lbl.Height
                ' Row height is the larger of the input and the label, plus the gap.
                myCurrentY += criteriaControlBottom + myDistance

                ' Dictionary.Add would throw on a repeated key; each control here is newly
                ' created.
                mySupplementsByControl.Add(CType(ccInfo.Control, IDataControl), supplement)

                Exit For
            End If

        Next

    End Sub

    ''' <summary>
    ''' Builds all criteria rows with layout suspended. The first pass builds only the detail
    ''' reference row so it sits on top. Then the remaining filter fields and the supplements are
    ''' merged into one list sorted by PreferredOrderComparer and built in that order. Finally the
    ''' form is widened by any shortfall: a panel of 400 with a required width of 450 adds 50
    ''' pixels.
    ''' </summary>
    Private Sub CreateCriteriaControls( _
      ByVal table As Table, _
      ByVal applicationCompleter As ApplicationCompleter, _
      ByVal detailReferenceField As ReferenceField, _
      ByVal detailReferenceValue As System.Guid, _
      ByRef lowestBottom As Integer)

        SuspendLayout()

        ' Starts at 0 and is raised by the rows through the ByRef parameter.
        Dim minCriteriaPanelWidth As Integer
        CreateCriteriaControls(table, applicationCompleter, detailReferenceField, detailReferenceValue, True, lowestBottom, minCriteriaPanelWidth)

        ' Jetzt alles wieder zusammen in die gewünschte Ordnung.
        Dim allSorted As New List(Of IPreferredOrder)

        For Each vf As ViewField In table.FindView.ViewParts(0).FilterFieldsInPreferredOrder
            If Not vf.Field Is detailReferenceField Then allSorted.Add(CType(vf, IPreferredOrder))
        Next

        Dim supp As FindViewSupplementBase
        For Each supp In table.FindView.Supplements
            allSorted.Add(supp)
        Next

        allSorted.Sort(New PreferredOrderComparer)

        For Each iPrefOrder As IPreferredOrder In allSorted
            Dim vf As ViewField = TryCast(iPrefOrder, ViewField)
            ' The list holds only view fields and supplements, so anything that is not a ViewField
            ' is a supplement.
            If vf Is Nothing Then
                CreateCriteriaControls(applicationCompleter, table, lowestBottom, minCriteriaPanelWidth, CType(iPrefOrder, FindViewSupplementBase))
            Else
                CreateCriteriaControls(table, applicationCompleter, detailReferenceField, detailReferenceValue, False, lowestBottom, minCriteriaPanelWidth, vf)
            End If
        Next

        If cPanelCriteria.Width < minCriteriaPanelWidth Then Width += minCriteriaPanelWidth - cPanelCriteria.Width

        ResumeLayout()

    End Sub

#End Region

    ''' <summary>
    ''' Focuses the first criteria input and selects its whole content when it supports that. At
    ''' least one criteria control must exist, or the index throws.
    ''' </summary>
    Private Sub FocusFirstCriteriaControl()
        Dim ctrl As Control = CType(myCriteriaControls(0), Control)
        ctrl.Focus()
        If TypeOf ctrl Is IFullySelectableControl Then
            CType(ctrl, IFullySelectableControl).SelectFullContent()
        End If
    End Sub

    ''' <summary>
    ''' Formatted column sorted last and its direction. Clicking the same header again toggles the
    ''' direction; clicking a different one starts ascending.
    ''' </summary>
    Dim pSortedOn As String
    Dim pSortingDirection As System.ComponentModel.ListSortDirection

    ''' <summary>
    ''' Sorts by clicks on formatted columns only. The actual sort uses the hidden raw column with
    ''' the prefix removed, so numbers and dates sort by value rather than by their text. The sort
    ''' glyph is shown on the visible formatted header. Example: clicking "Formatted_Amount" sorts
    ''' on "Amount".
    ''' </summary>
    Private Sub SortOnColHeaderMouseClick(ByVal ColIndex As Integer)
        Dim DgColumn As DataGridViewColumn = Me.cGridResults.Columns(ColIndex)
        Dim columnName As String = DgColumn.DataPropertyName
        If columnName.IndexOf(FormattedPrefix) = -1 Then Return
        If columnName = pSortedOn Then
            If pSortingDirection = ListSortDirection.Ascending Then
                pSortingDirection = ListSortDirection.Descending
            Else
                pSortingDirection = ListSortDirection.Ascending
            End If
        Else
            pSortingDirection = ListSortDirection.Ascending
        End If

        ' Looking up a missing column by name returns Nothing, so the click is then ignored.
        Dim col As DataGridViewColumn = Me.cGridResults.Columns(columnName.Replace(FormattedPrefix, String.Empty))
        If col Is Nothing Then
            Exit Sub
        Else
            Me.cGridResults.Sort(col, pSortingDirection)
            pSortedOn = columnName
            If pSortingDirection = ListSortDirection.Ascending Then
                DgColumn.HeaderCell.SortGlyphDirection = SortOrder.Ascending
            Else
                DgColumn.HeaderCell.SortGlyphDirection = SortOrder.Descending
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gives the top panel the height the criteria need, capped at two thirds of the client height.
    ''' For ClientSize.Height 600 the cap is (2*600)\3 = 400, so a need of 450 becomes 400 and a
    ''' need of 300 stays 300.
    ''' </summary>
    Private Sub VerticalAutoSize()

        If Not myAllowVerticalAutoSize Then Return

        If myLowestCriteriaBottom > (2 * ClientSize.Height \ 3) Then
            ' Maximize height of criteria controls.
            cPanelTop.Height = 2 * ClientSize.Height \ 3
        Else
            cPanelTop.Height = myLowestCriteriaBottom
        End If

    End Sub

    ''' <summary>
    ''' Uses the field's friendly name as column header. If another non-reference user display field
    ''' in the same view part has the same name, it appends the owning table's name in parentheses,
    ''' for example "Name (Customer)".
    ''' </summary>
    Private Function HeaderText(ByVal viewField As ViewField) As String
        Dim hText As String = viewField.FriendlyName
        For Each vt As ViewTable In viewField.Parent.Parent.ViewTables
            For Each vf As ViewField In vt.DisplayFields
                If vf.IsUserField AndAlso Not TypeOf vf.Field Is ReferenceField Then
                    If vf IsNot viewField AndAlso vf.FriendlyName = hText Then Return hText & " (" & viewField.Parent.Table.FriendlyName & ")"
                End If
            Next
        Next
        Return hText
    End Function

    ''' <summary>
    ''' Writes the constants of template criteria into matching inputs and locks them with NoEdit.
    ''' On range fields GreaterOrEqual fills the From input and SmallerOrEqual the To input.
    ''' StringLike matches a string field, and Equal matches any non-range field. An Equal criterion
    ''' on a range field matches no input and therefore stays a direct criterion in
    ''' GenerateCriteria.
    ''' </summary>
    Private Sub FillTemplateCriteria()

        If Not mySearchTemplate Is Nothing Then

            Dim nvfc As NumberedViewFieldSearchCriteria
            Dim suffice As Boolean

            For Each crit As SearchCriteriaBase In mySearchTemplate.Criteria
                ' Criteria placed by an earlier ClearCriteria are skipped. Their inputs are
                ' locked, so ClearCriteria left the values in place.
                If Not mySearchTemplateCriteriaRealizedInControls.Contains(crit) Then
                    nvfc = TryCast(crit, NumberedViewFieldSearchCriteria)
                    If Not nvfc Is Nothing Then

                        For Each c As IDataControl In myCriteriaControls
                            suffice = False
                            If c.Field Is nvfc.ViewField.Field Then
                                If TypeOf (c.Field) Is RangeValidatingField AndAlso Not TypeOf (c.Field) Is EnumerationField Then
                                    If nvfc.Comparison = ComparisonType.GreaterOrEqual AndAlso CType(c, Control).Name.EndsWith("From") Then
                                        suffice = True
                                    ElseIf nvfc.Comparison = ComparisonType.SmallerOrEqual AndAlso CType(c, Control).Name.EndsWith("To") Then
                                        suffice = True
                                    End If
                                ElseIf nvfc.Comparison = ComparisonType.StringLike AndAlso TypeOf (c.Field) Is StringField Then
                                    suffice = True
                                ElseIf nvfc.Comparison = ComparisonType.Equal Then
                                    suffice = True
                                End If
                            End If
                            If suffice Then
                                c.DatabaseValue = nvfc.Constant
                                c.NoEdit = True
                                mySearchTemplateCriteriaRealizedInControls.Include(crit)
                            End If
                        Next
                    End If
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Resets the form to the entry state: the grid is hidden, the count text is cleared,
    ''' supplement inputs go back to their template default (or DBNull when there is none), and
    ''' every unlocked input is set to DBNull. It then reapplies the template, focuses the first
    ''' input and makes Search the default button.
    ''' </summary>
    Private Sub ClearCriteria()
        cGridResults.Visible = False
        cLabelCount.Text = String.Empty

        Dim searchField As DefaultableField

        ' Werte setzen.
        For Each fo As IDataControl In myCriteriaControls
            If mySupplementsByControl.ContainsKey(fo) Then
                searchField = TryCast(mySupplementsByControl(fo).Template, DefaultableField)
                If Not searchField Is Nothing AndAlso searchField.HasDefault Then
                    fo.DatabaseValue = searchField.UntypedDefaultValue
                Else
                    fo.DatabaseValue = DBNull.Value
                End If
            Else
                If Not fo.NoEdit Then fo.DatabaseValue = DBNull.Value
            End If
        Next

        ' Templatewerte setzen und NoEdit setzen.
        FillTemplateCriteria()

        ' Keyboard-Zuordnungen
        FocusFirstCriteriaControl()
        AcceptButton = cButtonSearch

    End Sub

    ''' <summary>
    ''' Disables the actions that need a result set; used after criteria are cleared.
    ''' </summary>
    Private Sub SetButtonsToDefault()
        cButtonOK.Enabled = False
        cButtonCopy.Enabled = False
        cButtonLoadAllRows.Enabled = False
    End Sub

    ''' <summary>
    ''' Builds the criteria for the find view with the given row limit. Every non-DBNull input
    ''' contributes: supplement inputs through their supplement's CreateCriteria (a Nothing result
    ''' is dropped), From as &gt;=, To as &lt;=, strings as StringLike, and everything else as
    ''' Equal. The table's arbitrary restriction expressions and the template criteria not placed in
    ''' inputs are always appended.
    ''' </summary>
    Private Function GenerateCriteria(ByVal maxRows As Integer) As SearchCriteriaCollection

        Dim searchCriteria As New SearchCriteriaCollection(myTable.FindView)
        searchCriteria.MaxRows = maxRows

        ' Fenster-Elemente auslesen.
        Dim filterComparison As ComparisonType
        For Each fltr As IDataControl In myCriteriaControls

            With fltr
                If Not Convert.IsDBNull(.DatabaseValue) Then

                    If mySupplementsByControl.ContainsKey(fltr) Then
                        Dim scrit As SupplementalSearchCriteria = mySupplementsByControl(fltr).CreateCriteria(fltr.DatabaseValue)
                        If Not scrit Is Nothing Then searchCriteria.Add(scrit)
                    Else
                        ' Example: From 10 and To 20 on a numeric field yield two criteria,
                        ' GreaterOrEqual 10 and SmallerOrEqual 20, and an empty To adds only the
                        ' first.
                        If TypeOf (.Field) Is RangeValidatingField AndAlso Not TypeOf (.Field) Is EnumerationField Then
                            If CType(fltr, Control).Name.EndsWith("From") Then
                                filterComparison = ComparisonType.GreaterOrEqual
                            Else
                                filterComparison = ComparisonType.SmallerOrEqual
                            End If
                        ElseIf TypeOf (.Field) Is StringField Then
                            filterComparison = ComparisonType.StringLike
                        Else
                            filterComparison = ComparisonType.Equal
                        End If
                        searchCriteria.Add(New NumberedViewFieldSearchCriteria(myTable.FindView.FindFilterField(.Field), filterComparison, .DatabaseValue))
                    End If

                End If
            End With

        Next

        ' ArbitraryRestrictions
        For Each ar As ArbitraryRestrictionExpression In myTable.ArbitraryRestrictionExpressions
            searchCriteria.Add(New ArbitraryRestrictionSearchCriteria(ar))
        Next

        ' Vorlagen-Kriterien
        If Not mySearchTemplate Is Nothing Then
            For Each criterion As SearchCriteriaBase In mySearchTemplate.Criteria
                If Not mySearchTemplateCriteriaRealizedInControls.Contains(criterion) Then
                    searchCriteria.Add(criterion)
                End If
            Next
        End If

        ' Done.
        Return searchCriteria

    End Function

    ''' <summary>
    ''' True only for the From half of a range pair, recognised by the "From" name suffix given in
    ''' CreateCriteriaControls.
    ''' </summary>
    Private Function IsFromControl(ByVal ctrl As Control) As Boolean
        Dim dc As IDataControl = CType(ctrl, IDataControl)
        If TypeOf dc.Field Is RangeValidatingField AndAlso Not TypeOf dc.Field Is EnumerationField AndAlso ctrl.Name.EndsWith("From") Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the first other input bound to the same Field, which is the To partner of a range
    ''' pair; returns Nothing when none exists.
    ''' </summary>
    Private Function FindToControl(ByVal fromControl As IDataControl) As IDataControl
        For Each c As IDataControl In myCriteriaControls
            If c.Field Is fromControl.Field And Not c Is fromControl Then
                Return c
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Turns grid multi-select and the load-all button on or off, then lays the bottom buttons out
    ''' left to right: load-all when shown, New, Copy, Cancel, then the count label. The gap is
    ''' taken from the designer distance between OK and load-all: OK at 10 with width 75 and
    ''' load-all at 93 gives 8.
    ''' </summary>
    Private Sub ConfigureLoadAllRows(ByVal allowLoadAllRows As Boolean)

        Dim distance As Integer = cButtonLoadAllRows.Left - cButtonOK.Left - cButtonOK.Width

        cGridResults.MultiSelect = allowLoadAllRows

        ' Button ggf.: Alle.
        cButtonLoadAllRows.Visible = allowLoadAllRows

        Dim cursorLeft As Integer
        If allowLoadAllRows Then
            cursorLeft = cButtonLoadAllRows.Left + cButtonLoadAllRows.Width + distance
        Else
            cursorLeft = cButtonLoadAllRows.Left
        End If

        ' Button: Neu...
        cButtonAddNewRow.Left = cursorLeft
        cursorLeft = cursorLeft + cButtonAddNewRow.Width + distance

        ' Button: Kopieren
        cButtonCopy.Left = cursorLeft
        cursorLeft = cursorLeft + cButtonCopy.Width + distance

        ' Button: Abbrechen
        cButtonCancel.Left = cursorLeft
        cursorLeft = cursorLeft + cButtonCancel.Width + distance

        ' Label: Anzahl
        cLabelCount.Left = cursorLeft
        ' The count label fills the space up to the appearance button, minus one gap.
        cLabelCount.Width = cPersistAppearanceButton.Left - cLabelCount.Left - distance

    End Sub


#End Region

#Region " Click event handlers "

    ''' <summary>
    ''' Runs the query and fills the grid. The cursor is reset in Finally, so an exception from the
    ''' query still propagates but leaves the default cursor.
    ''' </summary>
    <SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
    Private Sub Search()
        Me.Cursor = Cursors.WaitCursor

        Try

            ' Requests one row more than shown: with myMaxRows 100 it asks for 101, and getting
            ' 101 back means more exist.
            Dim searchCriteria As SearchCriteriaCollection = GenerateCriteria(myMaxRows + 1)

            ' Abfrageparameter setzen.
            Dim displayFields As List(Of ViewField) = New List(Of ViewField)

            For Each vt As ViewTable In myTable.FindView.ViewParts(0).ViewTables
                For Each vf As ViewField In vt.DisplayFields
                    ' The primary key is always loaded; ReturnResults and the load-all handler
                    ' read the key from the first column, index 0.
                    If vf.Field Is myTable.PrimaryKeyField OrElse IsDisplayField(vf) Then displayFields.Add(vf)
                Next vf
            Next vt

            Dim acd As DataAccessor = New DataAccessor(myApplicationCompleter.DBFactory, searchCriteria, displayFields.ToArray())
            acd.CommandTimeoutSeconds = 120 'Bisschen mehr als Default
            acd.LoadData()

            If acd.Data IsNot Nothing AndAlso acd.Data.Tables.Count > 0 AndAlso acd.Data.Tables(0).Rows.Count > 0 Then

                Dim tbl As DataTable = acd.Data.Tables(0)
                myFormattedColumns.Clear()
                For Each vf As ViewField In myTable.FindView.ViewParts(0).DisplayFieldsInPreferredOrder
                    ' Adds a string column for each display field that came back, named with
                    ' FormattedPrefix and captioned with the friendly name.
                    If IsDisplayField(vf) AndAlso tbl.Columns.Contains(vf.Name) Then
                        ' Add and fill a formatted column
                        Dim newColumn As New DataColumn
                        newColumn.ColumnName = FormattedPrefix & vf.Name
                        newColumn.Caption = vf.FriendlyName
                        tbl.Columns.Add(newColumn)
                        myFormattedColumns.Add(vf)
                    End If
                Next vf

                Dim moreRowsExist As Boolean = acd.Data.Tables(0).Rows.Count > myMaxRows
                If moreRowsExist Then
                    ' Delete followed by AcceptChanges removes the extra row: 101 rows with
                    ' myMaxRows 100 drop index 100 and leave 100.
                    tbl.Rows(myMaxRows).Delete()
                    acd.Data.AcceptChanges()
                End If

                ' Format values
                acd.Data = Nothing
                Dim rowView As ViewField() = searchCriteria.FindView.ViewParts(0).DisplayFieldsInPreferredOrder

                For Each row As DataRow In tbl.Rows
                    For Each vf As ViewField In rowView
                        If IsDisplayField(vf) AndAlso tbl.Columns.Contains(vf.Name) Then
                            ' Each formatted cell holds the field's own FormatValue of the raw
                            ' value in the same row.
                            row(FormattedPrefix & vf.Name) = vf.Field.FormatValue(row(vf.Name))
                        End If
                    Next vf
                Next row

                ' Now set the DataSource
                cGridResults.DataSource = tbl
                ' Raw columns are hidden and only the formatted twins are shown, read-only and
                ' sized to their content. The key column has no twin, because IsDisplayField
                ' excludes it.
                For Each vf As ViewField In rowView
                    Dim dsc As DataGridViewColumn
                    dsc = cGridResults.Columns(vf.Name)
                    If Not dsc Is Nothing Then dsc.Visible = False
                    If IsDisplayField(vf) Then
                        dsc = cGridResults.Columns(FormattedPrefix & vf.Name)
                        If Not dsc Is Nothing Then
                            dsc.HeaderText = HeaderText(vf)
                            dsc.ReadOnly = True
                            dsc.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                        End If
                    End If
                Next

                cGridResults.Visible = True ' Muss vor dem Rest kommen, sonst klappt CurrentCell.Selected nicht.
                AcceptButton = cButtonOK
                cGridResults.Rows(0).Selected = True
                cButtonOK.Enabled = True
                ' Load-all becomes usable only when the dialog was opened to allow it.
                cButtonLoadAllRows.Enabled = myAllowLoadAllRows
                cGridResults.Focus()
                If moreRowsExist Then
                    ' With overflow the count text states that more than myMaxRows hits exist;
                    ' otherwise it gives the exact row count.
                    cLabelCount.Text = String.Format("Mehr als {0} Treffer existieren.", myMaxRows)
                Else
                    cLabelCount.Text = String.Format("{0} Treffer", tbl.Rows.Count)
                End If

                cButtonCopy.Enabled = True

            Else

                ' With no rows the grid is hidden, the result actions are disabled and Search
                ' becomes the default button again.
                cGridResults.Visible = False
                cLabelCount.Text = "Keine Datensätze gefunden"
                AcceptButton = cButtonSearch
                cButtonOK.Enabled = False
                cButtonLoadAllRows.Enabled = False
                cButtonCopy.Enabled = False
                FocusFirstCriteriaControl()

            End If

        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Copies the grid as tab-separated text: a header row of friendly names, then one line per row
    ''' from the formatted columns. If exactly one of several rows is selected, the user is asked
    ''' whether to copy everything, and answering No copies only that row. Otherwise a partial
    ''' selection copies the selected rows and a full one copies all. askAllQ True means only
    ''' selected rows are copied.
    ''' </summary>
    Private Sub CopyToClipboard()
        Dim Results As DataTable = DirectCast(cGridResults.DataSource, DataTable)
        If Results Is Nothing Then Exit Sub
        If Results.Rows.Count <= 0 Then Exit Sub
        Dim Result As New System.Text.StringBuilder
        Dim needsTab As Boolean = False
        Dim askAllQ As Boolean
        If cGridResults.SelectedRows.Count = 1 AndAlso cGridResults.Rows.Count > 1 Then
            Dim sQuestion As String
            sQuestion = "Möchten Sie alle Datensätze kopieren?"
            askAllQ = MessageBox.Show(Me, sQuestion, Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.No
        Else
            askAllQ = (cGridResults.SelectedRows.Count <> cGridResults.Rows.Count)
        End If

        Dim selectedRows As New List(Of DataGridViewRow)
        If askAllQ Then
            For Each r As DataGridViewRow In cGridResults.Rows
                If r.Selected Then selectedRows.Add(r)
            Next
        Else
            For Each r As DataGridViewRow In cGridResults.Rows
                selectedRows.Add(r)
            Next
        End If

        For Each vf As ViewField In myFormattedColumns

            If needsTab Then
                Result.Append(ControlChars.Tab)
            Else
                needsTab = True
            End If
            Result.Append(vf.FriendlyName)
        Next
        Result.Append(Environment.NewLine)

        For Each r As DataGridViewRow In selectedRows

            needsTab = False
            ' Values containing a tab, quote, CR, LF or vertical tab are quoted with inner quotes
            ' doubled, so He said "hi" becomes "He said ""hi""". Vertical tabs become line breaks.
            Dim escapeChars As Char() = New Char() {ControlChars.Tab, ControlChars.Quote, ControlChars.Cr, ControlChars.Lf, ControlChars.VerticalTab}

            For Each vf As ViewField In myFormattedColumns

                Dim dgCell As DataGridViewCell = r.Cells(FormattedPrefix & vf.Name)
                If needsTab Then
                    Result.Append(ControlChars.Tab)
                Else
                    needsTab = True
                End If
                Dim value As String = dgCell.Value.ToString
                'It contains an Escape char -> we need to put it in double quote - enclose and to avoid Scope problems
                If value.IndexOfAny(escapeChars) < 0 Then
                    'No need to add quotes
                    Result.Append(value)
                Else
                    Result.Append(ControlChars.Quote)
                    'chr(11) = Shift + Enter....
                    Result.Append(value.Replace(ControlChars.VerticalTab, Environment.NewLine).Replace(ControlChars.Quote, ControlChars.Quote & ControlChars.Quote))
                    Result.Append(ControlChars.Quote)
                End If
            Next vf
            Result.Append(Environment.NewLine)
        Next
        ' Replaces whatever the clipboard held with the text.
        My.Computer.Clipboard.Clear()
        My.Computer.Clipboard.SetText(Result.ToString)
    End Sub

    ''' <summary>
    ''' A view field is shown in the results when it is a user field, marked for display and visible
    ''' in search results, not hidden, and not the primary key field of the first view table.
    ''' </summary>
    Private Function IsDisplayField(ByVal vf As ViewField) As Boolean
        Return vf.IsUserField _
          AndAlso vf.Field.DisplayInSearchResults AndAlso vf.Field.VisibleInSearchResults _
          AndAlso vf IsNot myTable.FindView.FirstViewTable.DisplayFields.Find(myTable.PrimaryKeyField) _
          AndAlso vf.Field.UserInterface <> Field.UserInterfaceOption.Hidden
    End Function

    ''' <summary>
    ''' True only for view fields whose own name starts with FormattedPrefix and that also pass
    ''' IsDisplayField.
    ''' </summary>
    Private Function IsDisplayFieldFormatted(ByVal vf As ViewField) As Boolean
        Return vf.Name.StartsWith(FormattedPrefix) AndAlso IsDisplayField(vf)
    End Function

    ''' <summary>
    ''' In accessor mode it returns a DataAccessor over the current criteria built with limit 0 and
    ''' no display field list. Otherwise it returns the Guid in cell 0 of each selected row, in
    ''' SelectedRows order. Closing afterwards leaves this result in place, because the Closed
    ''' handler only fills in Canceled when no result exists.
    ''' </summary>
    Private Sub ReturnResults()

        If myReturnDataAccessor Then

            myResult = New FindResult(New DataAccessor(myApplicationCompleter.DBFactory, GenerateCriteria(0)))

        Else

            Dim selectedKeys As New List(Of System.Guid)
            For Each row As DataGridViewRow In cGridResults.SelectedRows
                selectedKeys.Add(CType(row.Cells(0).Value, Guid))
            Next
            myResult = New FindResult(selectedKeys)

        End If

        Close()

    End Sub

#End Region

#Region " Event handlers "

    ''' <summary>
    ''' The Idle handler defers an immediate template search until the form is shown and the message
    ''' loop is idle.
    ''' </summary>
    Private Sub FindDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ClearCriteria()
        AddHandler Application.Idle, AddressOf ApplicationIdleHandler
    End Sub

    ''' <summary>
    ''' Removes itself first, so the search runs at most once per form.
    ''' </summary>
    Private Sub ApplicationIdleHandler(ByVal sender As Object, ByVal e As EventArgs)
        RemoveHandler Application.Idle, AddressOf ApplicationIdleHandler
        If Not mySearchTemplate Is Nothing AndAlso mySearchTemplate.SearchImmediately Then
            Search()
        End If
    End Sub

    ''' <summary>
    ''' Closing by any route that set no result, such as the title bar close button, yields
    ''' Canceled, so Result is never Nothing after the dialog has closed. Removing the Idle handler
    ''' covers a close before the first idle event.
    ''' </summary>
    Private Sub FindDialog_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Closed
        If myResult Is Nothing Then
            myResult = New FindResult(FindResult.FindResultType.Canceled)
        End If
        RemoveHandler Application.Idle, AddressOf ApplicationIdleHandler
    End Sub

    Private Sub FindDialog_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        VerticalAutoSize()
    End Sub

    ''' <summary>
    ''' Makes Search the default button, and turns copy mode on only when a From input is entered
    ''' while its To partner is empty. Example: with To empty, typing 5 into From also puts 5 into
    ''' To.
    ''' </summary>
    Private Sub CriteriaControlEnterEventHandler(ByVal sender As Object, ByVal e As EventArgs)
        AcceptButton = cButtonSearch
        myCopyFromToFields = IsFromControl(CType(sender, Control)) AndAlso Convert.IsDBNull(FindToControl(CType(sender, IDataControl)).DatabaseValue)
    End Sub

    ''' <summary>
    ''' Clears the flag while copying so the To input's own change event, which reaches this handler
    ''' too, copies nothing; Finally restores it.
    ''' </summary>
    Private Sub CriteriaFromControlDatabaseValueChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
        If myCopyFromToFields Then
            myCopyFromToFields = False
            Try
                FindToControl(CType(sender, IDataControl)).DatabaseValue = CType(sender, IDataControl).DatabaseValue
            Finally
                myCopyFromToFields = True
            End Try
        End If
    End Sub

    Private Sub CriteriaFromControlLeaveEventHandler(ByVal sender As Object, ByVal e As EventArgs)
        ' Leaving the From input ends copy mode before the value is assigned again.
        myCopyFromToFields = False
        ' Trick dotnet into raising DatabaseValueChanged even if the value is unchanged.
        CType(sender, IDataControl).DatabaseValue = CType(sender, IDataControl).DatabaseValue
    End Sub

    Private Sub cButtonSearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cButtonSearch.Click
        Search()
    End Sub

    ''' <summary>
    ''' Clearing also disables OK, Copy and load-all until the next search.
    ''' </summary>
    Private Sub cButtonClearCriteria_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cButtonClearCriteria.Click
        ClearCriteria()
        SetButtonsToDefault()
    End Sub

    Private Sub cGridResults_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles cGridResults.ColumnHeaderMouseClick
        SortOnColHeaderMouseClick(e.ColumnIndex)
    End Sub

    Private Sub cButtonOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cButtonOK.Click
        ReturnResults()
    End Sub

    ''' <summary>
    ''' In accessor mode this behaves like OK. Otherwise it returns the keys of every row in the
    ''' table's DefaultView, that is all loaded rows (at most myMaxRows) in the current sort order,
    ''' taken from column 0.
    ''' </summary>
    Private Sub cButtonLoadAllRows_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cButtonLoadAllRows.Click

        If myReturnDataAccessor Then

            myResult = New FindResult(New DataAccessor(myApplicationCompleter.DBFactory, GenerateCriteria(0)))

        Else

            Dim view As DataView = CType(cGridResults.DataSource, DataTable).DefaultView
            Dim allResults(view.Count - 1) As Guid
            For i As Integer = 0 To view.Count - 1
                allResults(i) = CType(view(i)(0), Guid)
            Next
            myResult = New FindResult(allResults)

        End If

        Close()

    End Sub

    ''' <summary>
    ''' Signals the caller to create a new row instead of selecting one.
    ''' </summary>
    Private Sub cButtonAddNewRow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cButtonAddNewRow.Click
        myResult = New FindResult(FindResult.FindResultType.NewRowRequested)
        Close()
    End Sub

    Private Sub cButtonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cButtonCancel.Click
        myResult = New FindResult(FindResult.FindResultType.Canceled)
        Close()
    End Sub

    Private Sub cButtonCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cButtonCopy.Click
        CopyToClipboard()
    End Sub

    ''' <summary>
    ''' Lets the user change the row limit and searches again only when the dialog is confirmed and
    ''' the value actually changed.
    ''' </summary>
    Private Sub cLabelCount_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles cLabelCount.LinkClicked
        Using fmrd As New FindMaxRowsDialog
            fmrd.MaxRows = myMaxRows
            If fmrd.ShowDialog(Me) = DialogResult.OK Then
                If fmrd.MaxRows <> myMaxRows Then
                    myMaxRows = fmrd.MaxRows
                    Search()
                End If
            End If
        End Using
    End Sub

    Private Sub cGridResults_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles cGridResults.DoubleClick
        ' A double-click returns the selection only when results are present, which is when OK is
        ' enabled.
        If cButtonOK.Enabled Then ReturnResults()
    End Sub

#End Region

#Region " Public shared interface "

    ''' <summary>
    ''' Each shared helper creates the dialog, applies a non-empty window title, shows it modally
    ''' and returns its Result before the Using block disposes the form. This overload and the next
    ''' forward with no detail reference.
    ''' </summary>
    Public Shared Function FindPrimaryKey(ByVal applicationCompleter As ApplicationCompleter, ByVal table As Table, ByVal allowNew As Boolean) As FindResult
        Return FindPrimaryKey(applicationCompleter, table, allowNew, String.Empty, Nothing, Guid.Empty)
    End Function

    Public Shared Function FindPrimaryKey(ByVal applicationCompleter As ApplicationCompleter, ByVal table As Table, ByVal allowNew As Boolean, ByVal windowTitle As String) As FindResult
        Return FindPrimaryKey(applicationCompleter, table, allowNew, windowTitle, Nothing, Guid.Empty)
    End Function

    Public Shared Function FindAllPrimaryKeys(ByVal applicationCompleter As ApplicationCompleter, ByVal table As Table, ByVal allowNew As Boolean) As FindResult
        Return FindAllPrimaryKeys(applicationCompleter, table, allowNew, String.Empty)
    End Function

    ''' <summary>
    ''' Uses the constructor that enables load-all and multi-select, so the caller can get every
    ''' found key.
    ''' </summary>
    Public Shared Function FindAllPrimaryKeys(ByVal applicationCompleter As ApplicationCompleter, ByVal table As Table, ByVal allowNew As Boolean, ByVal windowTitle As String) As FindResult
        Using findDialog As New FindDialog(applicationCompleter, table, allowNew, True)
            If Not windowTitle Is Nothing AndAlso windowTitle.Length > 0 Then findDialog.Text = windowTitle
            findDialog.ShowDialog()
            Return findDialog.Result
        End Using
    End Function

    Public Shared Function FindPrimaryKey(ByVal applicationCompleter As ApplicationCompleter, ByVal table As Table, ByVal allowNew As Boolean, ByVal detailReferenceField As ReferenceField, ByVal detailReferenceValue As Guid) As FindResult
        Return FindPrimaryKey(applicationCompleter, table, allowNew, String.Empty, detailReferenceField, detailReferenceValue)
    End Function

    Public Shared Function FindPrimaryKey(ByVal applicationCompleter As ApplicationCompleter, ByVal table As Table, ByVal allowNew As Boolean, ByVal windowTitle As String, ByVal detailReferenceField As ReferenceField, ByVal detailReferenceValue As Guid) As FindResult
        Using findDialog As New FindDialog(applicationCompleter, table, allowNew, detailReferenceField, detailReferenceValue)
            If Not windowTitle Is Nothing AndAlso windowTitle.Length > 0 Then findDialog.Text = windowTitle
            findDialog.ShowDialog()
            Return findDialog.Result
        End Using
    End Function

    ''' <summary>
    ''' Opens the dialog in accessor mode and returns the DataAccessor only when the result type is
    ''' DataAccessorReturned, otherwise Nothing.
    ''' </summary>
    Public Shared Function GetSelectAccessor(ByVal applicationCompleter As ApplicationCompleter, ByVal table As Table) As DataAccessor
        Return GetSelectAccessor(applicationCompleter, table, Nothing, Guid.Empty)
    End Function

    Public Shared Function GetSelectAccessor(ByVal applicationCompleter As ApplicationCompleter, ByVal table As Table, ByVal detailReferenceField As ReferenceField, ByVal detailReferenceValue As Guid) As DataAccessor
        Using findDialog As New FindDialog(applicationCompleter, table, detailReferenceField, detailReferenceValue)
            findDialog.ShowDialog()
            If findDialog.Result.ResultType = FindResult.FindResultType.DataAccessorReturned Then
                Return findDialog.Result.Accessor
            Else
                Return Nothing
            End If
        End Using
    End Function

    ''' <summary>
    ''' Searches with a template, titled with the template's friendly name; searchTemplate must not
    ''' be Nothing because the constructor reads its Table.
    ''' </summary>
    Public Shared Function FindPrimaryKeys(ByVal applicationCompleter As ApplicationCompleter, ByVal searchTemplate As FindViewSearchTemplate, ByVal allowNew As Boolean, ByVal allowLoadAllRows As Boolean) As FindResult
        Using findDialog As New FindDialog(applicationCompleter, searchTemplate, allowNew, allowLoadAllRows)
            findDialog.Text = searchTemplate.FriendlyName
            findDialog.ShowDialog()
            Return findDialog.Result
        End Using
    End Function


    ''' <summary>
    ''' Runs only InitializeComponent and leaves the search state empty, with myTable Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal applicationCompleter As ApplicationCompleter, ByVal table As Table, ByVal allowNew As Boolean)
        NewInternal(applicationCompleter, table, allowNew, Nothing, Guid.Empty, False, False, Nothing)
    End Sub

    Public Sub New(ByVal applicationCompleter As ApplicationCompleter, ByVal table As Table, ByVal allowNew As Boolean, ByVal allowLoadAllRows As Boolean)
        NewInternal(applicationCompleter, table, allowNew, Nothing, Guid.Empty, False, allowLoadAllRows, Nothing)
    End Sub

    Public Sub New(ByVal applicationCompleter As ApplicationCompleter, ByVal searchTemplate As FindViewSearchTemplate, ByVal allowNew As Boolean, ByVal allowLoadAllRows As Boolean)
        NewInternal(applicationCompleter, searchTemplate.Table, allowNew, Nothing, Guid.Empty, False, allowLoadAllRows, searchTemplate)
    End Sub

    Public Sub New(ByVal applicationCompleter As ApplicationCompleter, ByVal table As Table, ByVal allowNew As Boolean, ByVal detailReferenceField As ReferenceField, ByVal detailReferenceValue As Guid)
        NewInternal(applicationCompleter, table, allowNew, detailReferenceField, detailReferenceValue, False, False, Nothing)
    End Sub

    ''' <summary>
    ''' Accessor-mode constructors: New is never offered and returnAccessor is True.
    ''' </summary>
    Public Sub New(ByVal applicationCompleter As ApplicationCompleter, ByVal table As Table)
        NewInternal(applicationCompleter, table, False, Nothing, Guid.Empty, True, False, Nothing)
    End Sub

    Public Sub New(ByVal applicationCompleter As ApplicationCompleter, ByVal table As Table, ByVal detailReferenceField As ReferenceField, ByVal detailReferenceValue As Guid)
        NewInternal(applicationCompleter, table, False, detailReferenceField, detailReferenceValue, True, False, Nothing)
    End Sub

    ''' <summary>
    ''' Nothing until the dialog has closed; afterwards it holds the selection, accessor, new-row
    ''' request or Canceled.
    ''' </summary>
    Public ReadOnly Property Result() As FindResult
        Get
            Return myResult
        End Get
    End Property

#End Region

#Region " Public instance methods "

    ''' <summary>
    ''' Names the searched table once one has been set; a form built with the parameterless
    ''' constructor falls back to the base text.
    ''' </summary>
    Overrides Function ToString() As String
        If myTable Is Nothing Then
            Return MyBase.ToString()
        Else
            Return MyBase.GetType().FullName & ", Text: " & myTable.FriendlyName & " suchen"
        End If
    End Function

#End Region

#Region " Nested classes "

    ''' <summary>
    ''' Flow panel that holds a From – To pair. Its SelectFullContent forwards to the first fully
    ''' selectable child and focuses it, so focusing a range row selects its From input.
    ''' </summary>
    Private Class FullSelectFlowLayoutPanel
        Inherits FlowLayoutPanel
        Implements IFullySelectableControl

        Public Sub SelectFullContent() Implements IFullySelectableControl.SelectFullContent
            Dim c As IFullySelectableControl = Enumerable.OfType(Of IFullySelectableControl)(Controls).FirstOrDefault()
            If Not c Is Nothing Then
                c.SelectFullContent()
                CType(c, Control).Focus()
            End If
        End Sub
    End Class

#End Region

End Class
