Imports System.Math
Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.HintTypes
Imports MiraRex.ApplicationCreator.WinForms.Hints
Imports MiraRex.Utilities.Collections
Imports MiraRex.WinForms.Controls
Imports MiraRex.WinForms.StandardForms

''' <summary>
''' A UserControl to display and edit one or more fields with standard WinForms controls.
''' </summary>
Partial Public Class FieldEntry : Inherits UserControl : Implements IFieldValueResolver
#Region "EventArgs classes"
    ''' <summary>
    ''' Holds information about a change to a database value to be used when raising a DatabaseValueChanged event.
    ''' </summary>
    Public Class DatabaseValueChangedEventArgs : Inherits EventArgs
        Public Sub New(ByVal dataControl As IDataControl, ByVal entryField As FieldEntry.EntryField)
            If dataControl Is Nothing Then Throw New ArgumentNullException("control")
            If entryField Is Nothing Then Throw New ArgumentNullException("entryField")
            myDataControl = dataControl
            myEntryField = entryField
        End Sub

        Private myDataControl As IDataControl
        Private myEntryField As EntryField

        ''' <summary>
        ''' The DataControl whose database value has been changed.
        ''' </summary>
        Public ReadOnly Property DataControl() As IDataControl
            Get
                Return myDataControl
            End Get
        End Property

        ''' <summary>
        ''' The EntryField affected by the change.
        ''' </summary>
        Public ReadOnly Property EntryField() As EntryField
            Get
                Return myEntryField
            End Get
        End Property
    End Class
#End Region
#Region "Raise events"
    ''' <summary>
    ''' Raise the DatabaseValueChanged event.
    ''' </summary>
    Protected Sub OnDatabaseValueChanged(ByVal e As DatabaseValueChangedEventArgs)
        If e Is Nothing then Throw New ArgumentNullException("e")
        RaiseEvent DatabaseValueChanged(Me, e)
    End Sub
#End Region
#Region "Helper classes"
    ''' <summary>
    ''' Holds information about the fields to display and edit and whether the fields are editable at all.
    ''' </summary>
    Public Class EntryField : Implements IHintable, ICheckable
        public Sub New(ByVal field As Field, ByVal editable As Boolean)
            If field Is Nothing Then Throw New ArgumentNullException("field")
            myField = field
            myEditable = editable
        End Sub

        public Sub New(ByVal field As Field, ByVal editable As Boolean, ByVal useDefaultValue As Boolean)
            If field Is Nothing Then Throw New ArgumentNullException("field")
            myField = field
            myEditable = editable
            myUseDefaultValue = useDefaultValue
        End Sub

        Private myField As Field
        Private myEditable As Boolean
        Private myUseDefaultValue As Boolean

        ''' <summary>
        ''' The Field to display.
        ''' </summary>
        Public ReadOnly Property Field() As Field
            Get
                Return myField
            End Get
        End Property

        ''' <summary>
        ''' Whether the Field is editable or not.
        ''' </summary>
        Public Property Editable() As Boolean
            Get
                Return myEditable
            End Get
            Set(ByVal value As Boolean)
                myEditable = value
            End Set
        End Property

        ''' <summary>
        ''' Whether the Field's default value (if any) should be used.
        ''' </summary>
        Public Property UseDefaultValue() As Boolean
            Get
                Return myUseDefaultValue
            End Get
            Set(ByVal value As Boolean)
                myUseDefaultValue = value
            End Set
        End Property

        Private myHints As New HintBaseCollection(Me)

        ''' <summary>
        ''' Returns the HintBaseCollection.
        ''' </summary>
        Public ReadOnly Property Hints() As HintBaseCollection Implements IHintable.Hints
            Get
                Return myHints
            End Get
        End Property

        ''' <summary>
        ''' Checks the declarations.
        ''' </summary>
        Public Sub Check() Implements ICheckable.Check
            Hints.Check()
        End Sub
    End Class

    ''' <summary>
    ''' A collection of EntryFields.
    ''' </summary>
    ''' <seealso cref="FieldEntry.EntryField"/>
	Public Class EntryFieldCollection : Inherits UniqueReferenceItemsCollection(Of FieldEntry.EntryField)

#Region "Add"
        Public Overloads Function Add(ByVal field As Field, ByVal editable As Boolean) As EntryField
            Return MyBase.Add(New EntryField(field, editable))
        End Function

        Public Overloads Function Add(ByVal field As Field, ByVal editable As Boolean, ByVal useDefaultValue As Boolean) As EntryField
            Return MyBase.Add(New EntryField(field, editable, useDefaultValue))
        End Function

        Public Overloads Sub Add(ByVal fields As FieldCollection, ByVal editable As Boolean)
            If fields Is Nothing Then Throw New ArgumentNullException("fields")
            For Each field As Field In fields
                Me.Add(field, editable)
            Next
        End Sub

        Public Overloads Sub Add(ByVal fields As FieldCollection, ByVal editable As Boolean, ByVal useDefaultValues As Boolean)
            If fields Is Nothing Then Throw New ArgumentNullException("fields")
            For Each field As Field In fields
                Me.Add(field, editable, useDefaultValues)
            Next
        End Sub

        Public Overloads Sub Add(ByVal fields As IEnumerable(Of Field), ByVal editable As Boolean)
            If fields Is Nothing Then Throw New ArgumentNullException("fields")
            For Each field As Field In fields
                Me.Add(field, editable)
            Next
        End Sub

        Public Overloads Sub Add(ByVal fields As IEnumerable(Of Field), ByVal editable As Boolean, ByVal useDefaultValue As Boolean)
            If fields Is Nothing Then Throw New ArgumentNullException("fields")
            For Each field As Field In fields
                Me.Add(field, editable, useDefaultValue)
            Next
        End Sub
#End Region
#Region "Item access"
        ''' <summary>
        ''' Return the single Item whose Field equals the given Field.
        ''' </summary>
        ''' <returns>The Item or Nothing if the Item is not in the collection.</returns>
		<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1043:UseIntegralOrStringArgumentForIndexers")> _
        Default Public Overloads ReadOnly Property Item(ByVal field As Field) As EntryField
            Get
                Dim result As EntryField = Nothing
                For Each entryField As EntryField In Me
                    ' Matches by reference, not by Equals. The scan continues past a hit so that
                    ' duplicates are caught.
                    If entryField.Field Is field Then
                        If result Is Nothing Then
                            result = entryField
                        Else
                            Throw New InvalidOperationException("This field occurs more than once in the collection.")
                        End If
                    End If
                Next
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Return the single Item whose Field Name equals the given Field Name.
        ''' </summary>
        ''' <param name="fieldName"></param>
        ''' <returns>The Item or Nothing if the Item is not in the collection.</returns>
        Default Public Overloads ReadOnly Property Item(ByVal fieldName As String) As EntryField
            Get
                Dim result As EntryField = Nothing
                If fieldName Is Nothing Then Throw New ArgumentNullException("fieldName")
                For Each entryField As EntryField In Me
                    If entryField.Field.Name = fieldName Then
                        If result Is Nothing Then
                            result = entryField
                        Else
                            Throw New InvalidOperationException("This field name occurs more than once in the collection.")
                        End If
                    End If
                Next
                Return result
            End Get
        End Property
#End Region
	End Class

#End Region

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AddHandler Application.Idle, AddressOf ApplicationIdleHandler
    End Sub

    ''' <summary>
    ''' Raised when the database value of one of the edited fields has changed.
    ''' </summary>
    Public Event DatabaseValueChanged As EventHandler(Of DatabaseValueChangedEventArgs)

    Private myEntryFields As New EntryFieldCollection

    'The ShortcutGenerator used to assign shortcuts.
    Private myShortcutGenerator As New ShortcutGenerator

	Private myDescription As String
	''' <summary>
	''' These maps hold only the controls registered as focusable in AddControl.
	''' </summary>
	Private myErrorProvidingControlsByEditableControl As New Dictionary(Of Control, Control)
    Private myEditableControlsByEntryField As New Dictionary(Of EntryField, Control)
    Private myEntryFieldsByEditableControl As New Dictionary(Of Control, EntryField)
    Private myMaximumWidthControls As New List(Of Control)
    Private labels As New List(Of FullSelectLabel)
    Private myForcedMinLabelWidth As Integer
    ''' <summary>
    ''' -1 means no table row is used yet.
    ''' </summary>
    Private myLastUsedRow As Integer = -1
    Private CtlDescriptionLabel As Label

#Region "Control creation"
    ''' <summary>
    ''' Add a control.
    ''' </summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
    Private Sub AddControl(ByVal ctrl As Control, _
                            ByVal inNewRow As Boolean, _
                            ByVal inLeftColumn As Boolean, _
                            ByVal spanColumns As Boolean, _
                            ByVal anchorRight As Boolean, _
                            ByVal addShortcut As Boolean, _
                            ByVal neededWidth As Integer, _
                            ByVal neededHeight As Integer, _
                            ByVal isFocusable As Boolean, _
                            ByVal entryField As EntryField, _
                            ByVal errorProvidingControl As Control)

        'Set size
        With ctrl
            ' A negative size (the Maximum style passes -1) leaves that dimension as it is, and
            ' Max clamps the minimum size to 0.
            If neededWidth >= 0 Then .Width = neededWidth
            If neededHeight >= 0 Then .Height = neededHeight
            .MinimumSize = New Size(Max(0, neededWidth), Max(0, neededHeight))
        End With

        'Anchor control
        If anchorRight Then ctrl.Anchor = ctrl.Anchor Or AnchorStyles.Right

        'Insert control
        If inNewRow Then
            ' A new row advances the row counter; without it the control joins the last row.
            ' Example: with a description in row 0, a label goes to row 1, column 0, and its
            ' control (inNewRow False) to row 1, column 1.
            myLastUsedRow += 1
            CtlTable.RowCount = myLastUsedRow + 1
            ' Row styles survive RowCount changes, so a style is added only when the table has
            ' fewer styles than rows.
            If CtlTable.RowStyles.Count < CtlTable.RowCount Then _
              CtlTable.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        End If
        CtlTable.Controls.Add(ctrl)
        CtlTable.SetColumn(ctrl, If(inLeftColumn, 0, 1))
        ' Always the last row, since RowCount - 1 equals myLastUsedRow after a new row.
        CtlTable.SetRow(ctrl, CtlTable.RowCount - 1)
        If spanColumns Then CtlTable.SetColumnSpan(ctrl, 2)

        'Add this to the forms shortcut list
        If addShortcut Then Me.ShortcutGenerator.Add(ctrl)

		' Labels and grouping headers pass isFocusable False and never enter the maps.
		' Dictionary.Add throws ArgumentException if the same control or EntryField is registered
		' twice.
		If isFocusable Then
			If errorProvidingControl IsNot Nothing Then _
			  myErrorProvidingControlsByEditableControl.Add(ctrl, errorProvidingControl)

            If entryField IsNot Nothing Then
                myEditableControlsByEntryField.Add(entryField, ctrl)
                myEntryFieldsByEditableControl.Add(ctrl, entryField)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Add a new Label to the end of the table with a given Name and Text.
    ''' </summary>
    ''' <param name="o">The object to add a label for.</param>
    ''' <returns>The Label that will be created</returns>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
    Private Function AddLabel(ByVal o As NamedObject, ByVal addShortcut As Boolean) As Label
        Dim CtlLabel As New FullSelectLabel
        With CtlLabel
            .Margin = New Padding(3, 3, 3, 3)
            .Padding = New Padding(0, 3, 0, 0)
            VisualStyleForm.ScaleControlToScaleFactor(CtlLabel)
            .Name = o.Name & "Label"
            ' "&" is doubled so the label shows it instead of taking it as a mnemonic prefix.
            .Text = o.FriendlyName.Replace("&", "&&")
            .Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top
            .AutoSize = True
        End With
        labels.Add(CtlLabel)

        'Add Label to table
        AddControl(CtlLabel, True, True, False, False, addShortcut, CtlLabel.Width, CtlLabel.Height, False, Nothing, Nothing)

        Return CtlLabel
    End Function

    ''' <summary>
    ''' Add a description if given.
    ''' </summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
    Private Sub CreateDescription()
        ' Description never returns Nothing, so Length is safe. An empty string means no
        ' description row.
        If Description.Length = 0 Then
            CtlDescriptionLabel = Nothing
        Else
            Dim CtlLabel As New Label
			With CtlLabel
				.Text = Description
				' With UseMnemonic off the text is shown literally, so no "&" doubling is needed.
				.UseMnemonic = False
				.Margin = New Padding(3, 3, 3, 12)
			End With
			VisualStyleForm.ScaleControlToScaleFactor(CtlLabel)
			' The description always takes row 0 and spans both columns.
			CtlTable.RowCount = 0
			If CtlTable.RowStyles.Count = 0 Then _
			  CtlTable.RowStyles.Add(New RowStyle(SizeType.AutoSize))
			CtlTable.Controls.Add(CtlLabel)
			CtlTable.SetRow(CtlLabel, 0)
			CtlTable.SetColumn(CtlLabel, 0)
			CtlTable.SetColumnSpan(CtlLabel, 2)
			' This extra AutoSize style is for the first field row; myLastUsedRow = 0 below makes
			' the first field land in row 1.
			CtlTable.RowStyles.Add(New RowStyle(SizeType.AutoSize))
			myLastUsedRow = 0
			CtlDescriptionLabel = CtlLabel
        End If
    End Sub

    'State variables used for Visibility tests
    Private mySetHeight As Boolean
    Private mySetWidth As Boolean
    ''' <summary>
    ''' Item1 is the table row, and Item2 is the display line count of that row's string field.
    ''' </summary>
    Private myLargeStringFieldLinesByTableRow As New List(Of Tuple(Of Integer, Integer))
    Private mySumOfLargeStringFieldLines As Integer
    Private myMinimumTableHeight As Integer

    ''' <summary>
    ''' Reset the error providers and all state variables.
    ''' </summary>
    Private Sub ResetState()
        myErrorProvidingControlsByEditableControl.Clear()
        CtlErrorProvider.Clear()
        myEntryFieldsByEditableControl.Clear()
        myEditableControlsByEntryField.Clear()
        myMaximumWidthControls.Clear()
        myLargeStringFieldLinesByTableRow.Clear()
        mySumOfLargeStringFieldLines = 0
        myMinimumTableHeight = 0
        labels.Clear()
        myForcedMinLabelWidth = 0
    End Sub

	<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
	Private Sub AddGrouping(ByVal entryField As EntryField)
		Dim lookahead As FieldGroupingHint = entryField.Field.Hints.FindFirst(Of FieldGroupingHint)()
		If lookahead IsNot Nothing Then
			Dim label As New Label
			VisualStyleForm.ScaleControlToScaleFactor(label)
			label.Text = lookahead.Text
			' An empty grouping text gets no background and leaves only the spacing.
			If lookahead.Text.Length > 0 Then
				If EnvironmentChecker.UseVisualStyles Then
					label.BackColor = SystemColors.ActiveBorder
				Else
					label.BackColor = SystemColors.ControlDark
				End If
			End If
			label.TextAlign = ContentAlignment.MiddleCenter
			' Adds 6 pixels above and 3 below to set the group apart from the previous field.
			label.Margin = New Padding(label.Margin.Left, label.Margin.Top + 6, label.Margin.Right, label.Margin.Bottom + 3)
			label.AutoSize = True
			AddControl(label, True, True, True, True, False, label.Width, label.Height, False, entryField, Nothing)
		End If
	End Sub

	''' <summary>
	''' Create Controls for all Fields.
	''' </summary>
	''' <param name="usage">The current usage mode.</param>
	''' <param name="assumeNoPreceedingLabels">
	''' If true, assume that there are no preceeding labels and don't create them.
	''' This makes sense when you don't want labels or want to embed them externally (by setting the ControlCreatorInfo.AddLabel option and reparenting the labels).</param>
	Private Sub CreateControls(ByVal usage As ControlUsage, ByVal assumeNoPreceedingLabels As Boolean)
		' ResetState runs before CreateDescription, so state from a previous build is gone before
		' any row is added.
		ResetState()
		CreateDescription()

		For Each entryField As EntryField In myEntryFields
			' This check comes before the permission check, so a Hidden field throws even where it
			' would otherwise be skipped.
			If entryField.Field.UserInterface = Field.UserInterfaceOption.Hidden Then
				Throw New InvalidOperationException("You cannot create FieldEntry controls for Fields with UserInterface Hidden.")
			End If

			'Only add the control if the user has the required permissions
			Dim rf As ReferenceField = TryCast(entryField.Field, ReferenceField)
			' Non-reference fields always get a control. A reference field gets none when the user
			' may not edit its master table; it stays in EntryFields without a control, so
			' EntryControl returns Nothing and CheckValues skips it.
			If rf Is Nothing OrElse rf.MasterTable.EditView.GetCurrentUserPermissions.IsGranted(Operations.UpdateFirstTable) Then
				' Creators are asked in order, and the first one that sets info.Control wins (see
				' Exit For below). A fresh ControlCreatorInfo for each creator keeps one creator's
				' settings from carrying over to the next.
				For Each creator As ControlCreatorBase In ApplicationCompleter.DefaultApplicationCompleter.ControlCreators
					Dim info As ControlCreatorInfo
					info = New ControlCreatorInfo(entryField.Field, entryField.Editable, assumeNoPreceedingLabels)
					info.Usage = usage

					creator.CreateControl(info)

					If info.Control IsNot Nothing Then
						' The grouping header is added before the label, so it sits above the
						' field. A field that no creator handles gets no header.
						AddGrouping(entryField)

						If entryField.Field.Description.Length > 0 Then _
						  CtlToolTip.SetToolTip(info.Control, entryField.Field.GetFullDescription)

						If info.AddLabel Then
							'Create and set the Label
							Dim l As Label = AddLabel(entryField.Field, True)
							If entryField.Field.Description.Length > 0 Then _
							  CtlToolTip.SetToolTip(l, entryField.Field.GetFullDescription)
						End If

						Dim neededControl As Control = info.Control

						'Get the needed width and height
						Dim neededWidth As Integer
						Dim neededHeight As Integer

						' A Maximum width passes -1, and the control is anchored right only after
						' the table has been sized (see CreateEntryControls).
						Select Case info.WidthStyle
							Case ControlCreatorInfo.SizeStyle.Control
								neededWidth = info.Control.Width
							Case ControlCreatorInfo.SizeStyle.Explicit
								neededWidth = info.ExplicitWidth
							Case ControlCreatorInfo.SizeStyle.Maximum
								neededWidth = -1
								myMaximumWidthControls.Add(info.Control)
						End Select

						' A Maximum height passes -1 and anchors to the bottom so the control
						' fills its row.
						Select Case info.HeightStyle
							Case ControlCreatorInfo.SizeStyle.Control
								neededHeight = info.Control.Height
							Case ControlCreatorInfo.SizeStyle.Explicit
								neededHeight = info.ExplicitHeight
							Case ControlCreatorInfo.SizeStyle.Maximum
								neededHeight = -1
								info.Control.Anchor = info.Control.Anchor Or AnchorStyles.Bottom
						End Select

						Dim defaultable As DefaultableField = TryCast(entryField.Field, DefaultableField)
						' The default is applied on every creation, whatever UseDefaultValue says;
						' that flag only governs the reapply in VisibleChanged. Created controls
						' must implement IDataControl, since DirectCast throws
						' InvalidCastException otherwise, here and at the event hookup.
						If defaultable IsNot Nothing Then
							If defaultable.HasDefault Then _
							  DirectCast(info.Control, IDataControl).DatabaseValue = defaultable.UntypedDefaultValue
						End If

						Dim sf As StringField = TryCast(entryField.Field, StringField)
						If sf IsNot Nothing Then
							Dim layoutHint As StringFieldLayoutHint = sf.Hints.OfType(Of StringFieldLayoutHint)().FirstOrDefault
							If layoutHint IsNot Nothing AndAlso layoutHint.UseMaximalHeight Then
								' Records the row index and line count. The percent height for
								' these rows is set in CreateEntryControls once the total is
								' known.
								myLargeStringFieldLinesByTableRow.Add(New Tuple(Of Integer, Integer)(If(info.AddLabel, myLastUsedRow, myLastUsedRow + 1), layoutHint.DisplayLines))
								mySumOfLargeStringFieldLines += layoutHint.DisplayLines
								info.Control.Anchor = info.Control.Anchor Or AnchorStyles.Bottom
							End If
						End If

						'Add the Control (and its label, if requested) to the table.
						AddControl(info.Control, Not info.AddLabel, False, False, info.AnchorRight, info.AddShortcut, neededWidth, neededHeight, True, entryField, neededControl)
						myMinimumTableHeight += neededHeight

						AddHandler DirectCast(info.Control, IDataControl).DatabaseValueChanged, AddressOf DatabaseValueChangedHandler

						' Subcontrol shortcuts are assigned only for editable controls.
						If info.Editable And info.AddSubControlShortcuts Then _
						  AddSubcontrolsToShortcutGenerator(info.Control)

						Exit For 'Control creator which returned a Control.
					End If
				Next
			End If 'Only add the FieldEntry if the user has the required permissions.
		Next
	End Sub

	''' <summary>
	''' Used to recursively add subcontrol shortcuts to the given collection.
	''' </summary>
	Private Sub AddSubcontrolsToShortcutGenerator(ByVal control As Control)
		' Walks all descendants depth-first, adding each control before its children.
		For Each child As Control In control.Controls
			Me.ShortcutGenerator.Add(child)
			AddSubcontrolsToShortcutGenerator(child)
		Next
	End Sub

	''' <summary>
	''' Collect the table's labels, grouping headers and description, which are not in the control maps.
	''' </summary>
	Private Function CollectNonEditableTableControls() As List(Of Control)
		Dim result As New List(Of Control)
		For Each ctrl As Control In CtlTable.Controls
			If Not myEntryFieldsByEditableControl.ContainsKey(ctrl) Then result.Add(ctrl)
		Next
		Return result
	End Function

    Private Sub FieldEntry_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            ' Runs every time the control becomes visible and overwrites entered values of fields
            ' with UseDefaultValue and a default. FieldValue indexes the control map directly, so
            ' fields without a created control are skipped.
            For Each entryField As EntryField In myEntryFields
                Dim defaultable As DefaultableField = TryCast(entryField.Field, DefaultableField)
                if defaultable IsNot Nothing Then
                    If entryField.UseDefaultValue AndAlso EntryControl(entryField) IsNot Nothing Then
                        If defaultable.HasDefault Then _
                          FieldValue(entryField) = defaultable.UntypedDefaultValue
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub FieldEntry_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        If CtlDescriptionLabel IsNot Nothing Then _
          CtlDescriptionLabel.AutoSize = True
    End Sub

    Private Sub DatabaseValueChangedHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The sender must be a control registered by CreateControls; the map lookup throws
        ' KeyNotFoundException otherwise.
        OnDatabaseValueChanged(New DatabaseValueChangedEventArgs(DirectCast(sender, IDataControl), myEntryFieldsByEditableControl(DirectCast(sender, Control))))
    End Sub

    Private Sub ApplicationIdleHandler(ByVal sender As Object, ByVal e As EventArgs)
        ' Runs only once, on the first idle after construction, and then unhooks itself. Shrinking
        ' the width by one pixel and restoring it raises two resizes, so anchoring and AutoScroll
        ' are worked out again against the size the control finally has.
        RemoveHandler Application.Idle, AddressOf ApplicationIdleHandler
        Dim newWidth As Integer = Me.Width
        Me.Width -= 1
        Me.Width = newWidth
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' The ShortcutGenerator used to assign shortcuts.
    ''' </summary>
    Public Property ShortcutGenerator() As ShortcutGenerator
        Get
            Return myShortcutGenerator
        End Get
        Set(ByVal value As ShortcutGenerator)
            ' The old generator is told to stop before it is replaced. Nothing yields a fresh
            ' generator, so the getter never returns Nothing.
            If myShortcutGenerator IsNot Nothing Then _
              myShortcutGenerator.AbortFindingShortcuts()
            If value Is Nothing Then
                myShortcutGenerator = New ShortcutGenerator
            Else
                myShortcutGenerator = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The Description to display above the controls.
    ''' </summary>
	Public Property Description() As String
		Get
			If myDescription Is Nothing Then
				Return String.Empty
			Else
				Return myDescription
			End If
		End Get
		Set(ByVal value As String)
			If value Is Nothing Then
				myDescription = String.Empty
			Else
				myDescription = value
			End If
		End Set
	End Property

    Public ReadOnly Property EntryFields() As EntryFieldCollection
        Get
            Return myEntryFields
        End Get
    End Property

    Public Property ForcedMinLabelWidth() As Integer
        Get
            Return myForcedMinLabelWidth
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then Throw New ArgumentOutOfRangeException("ForcedMinLabelWidth", "ForcedMinLabelWidth must not be negative.")
            ' ResetState sets this back to 0, so CreateEntryControls and ClearEntryControls
            ' discard any value set beforehand.
            myForcedMinLabelWidth = value
        End Set
    End Property
#End Region

#Region "Control creation methods"
    ''' <summary>
    ''' Create the Entry Controls for all Fields.
    ''' </summary>
    ''' <param name="usage">The current usage mode.</param>
    ''' <param name="setWidth">Whether the Width should be set to the preferred one.</param>
    ''' <param name="setHeight">Whether the Height should be set to the preferred one.</param>
    ''' <param name="useRightMargin">obsolete</param>
    ''' <param name="assumeNoPrecedingLabels">This is useful if you don't want labels or want to embed them externally (by setting the ControlCreatorInfo.AddLabel option and reparenting the labels).</param>
    ''' <remarks>If you want to create labels yourself, use 
    ''' <seealso cref="CreateEntryControls(ControlUsage, Boolean, Boolean, Boolean)"/>.</remarks>
	<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2208:InstantiateArgumentExceptionsCorrectly")> _
	Public Sub CreateEntryControls(ByVal usage As ControlUsage, ByVal setWidth As Boolean, ByVal setHeight As Boolean, ByVal useRightMargin As Boolean, ByVal assumeNoPrecedingLabels As Boolean)
		' Pairs with ResumeLayout at the end; an exception in between leaves layout suspended.
		Me.SuspendLayout()

		'Clear the table
		Dim oldTableControls As List(Of Control) = CollectNonEditableTableControls()
		CtlTable.Controls.Clear()
		For Each oldCtrl As Control In oldTableControls
			oldCtrl.Dispose()
		Next
		CtlTable.RowStyles.Clear()
		CtlTable.RowCount = 0
		' -1 means no row is used yet. The first new row makes it 0, unless CreateDescription has
		' already set it to 0.
		myLastUsedRow = -1
		'And (re-)create the Controls
		CreateControls(usage, assumeNoPrecedingLabels)
		' FilledWithPoints is set only on field labels collected by AddLabel, not on the
		' description or grouping headers.
		If labels.Count > 0 Then
			For Each CtlLabel As FullSelectLabel In labels
				CtlLabel.FilledWithPoints = True
			Next
		Else
			' With no labels, column 0 stays empty, so the description moves to column 1 above the
			' controls.
			If CtlDescriptionLabel IsNot Nothing Then
				CtlTable.SetColumnSpan(CtlDescriptionLabel, 1)
				CtlTable.SetColumn(CtlDescriptionLabel, 1)
			End If
		End If

		' The width is taken from the preferred size before the maximum-width controls are
		' anchored right.
		If setWidth Then
			Width = PreferredWidth()
		End If

		'Let the controls with maximum width stretch to the right.
		For Each ctrl As Control In myMaximumWidthControls
			ctrl.Anchor = ctrl.Anchor Or AnchorStyles.Right
		Next

		If EntryFields.Count = 0 AndAlso CtlDescriptionLabel IsNot Nothing Then
			CtlDescriptionLabel.AutoSize = True
		End If

		'Set ratios of all FieldEntry's TableLayoutPanel's rows
		For Each rowInfo As Tuple(Of Integer, Integer) In myLargeStringFieldLinesByTableRow
			' The index refers to a row style added by AddControl or CreateDescription.
			With CtlTable.RowStyles.Item(rowInfo.Item1)
				.SizeType = SizeType.Percent
				' VB "/" divides as floating point, so fields with 3 and 1 lines give rows of 0.75
				' and 0.25. Percent rows share the remaining height by these ratios.
				.Height = rowInfo.Item2 / mySumOfLargeStringFieldLines
			End With
		Next

		'Set our own height and fill the docking to the FieldEntry's client area to make FieldEntry support AutoScroll
		If setHeight Then
			Me.Height = PreferredHeight()
			' Docking to Fill happens only when StringFieldLayoutHint rows exist; otherwise the
			' control keeps the height just set.
			If mySumOfLargeStringFieldLines > 0 Then 'fill only when StringFieldLayoutHint sizes exist
				CtlTable.Dock = DockStyle.Fill
				Me.Dock = DockStyle.Fill
			End If
		End If

		Me.ResumeLayout()
	End Sub

	Public Sub CreateEntryControls(ByVal usage As ControlUsage, ByVal setWidth As Boolean, ByVal setHeight As Boolean, ByVal useRightMargin As Boolean)
		Me.CreateEntryControls(usage, setWidth, setHeight, useRightMargin, False)
	End Sub

	Public Sub CreateEntryControls(ByVal usage As ControlUsage)
		Me.CreateEntryControls(usage, True, True, True, False)
	End Sub

	Public Sub CreateEntryControls(ByVal usage As ControlUsage, ByVal assumeNoPrecedingLabels As Boolean)
		Me.CreateEntryControls(usage, True, True, True, assumeNoPrecedingLabels)
	End Sub

    ''' <summary>
    ''' Clear and dispose the Entry Controls for all Fields.
    ''' </summary>
    Public Sub ClearEntryControls()
        'Collect all controls to save time (I don't see why one would add or remove fields and sort them)
        Dim controls As New List(Of Control)
        ' Editable controls are collected through the map before ResetState empties it. They are
        ' disposed only after they have left the table, because disposing controls still in the
        ' hierarchy throws (see Dispose).
        For Each entryField As EntryField In myEntryFields
            Dim dctrl As Control = Nothing
            If Not myEditableControlsByEntryField.TryGetValue(entryField, dctrl) Then Continue For
            controls.Add(dctrl)
            'Remove the eventhandler to prevent memory leaks
            RemoveHandler DirectCast(dctrl, IDataControl).DatabaseValueChanged, AddressOf DatabaseValueChangedHandler
            dctrl.DataBindings.Clear() 'because controls can only be bound again when they're NOT bound, but used.
        Next

        ' The EntryFields list itself is emptied here, so fields must be added again before the
        ' next CreateEntryControls.
        myEntryFields.Clear()

        'Clear the table
        controls.AddRange(CollectNonEditableTableControls())
        CtlTable.Controls.Clear()
        CtlTable.RowStyles.Clear()
        CtlTable.RowCount = 0
        myLastUsedRow = -1
        CtlDescriptionLabel = Nothing
        CtlToolTip.RemoveAll()

        ResetState()

        'Dispose the controls
        For Each ctrl As Control In controls
            'Dispose the controls to stop wasting resources
            ctrl.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Get the preferred height of Me.
    ''' </summary>
    ''' <remarks>Remember to set the MinimumSize after calling ClearEntryControls() and creating new controls.</remarks>
    Public Function PreferredHeight() As Integer
        ' The table's preferred height plus 2; for example, a 300-pixel table gives 302.
        Return CtlTable.PreferredSize.Height + 2
    End Function

    ''' <summary>
    ''' Get the preferred width of Me.
    ''' </summary>
    ''' <remarks>Remember to set the Width after calling ClearEntryControls() and creating new controls.</remarks>
    Public Function PreferredWidth() As Integer
        Return CtlTable.PreferredSize.Width + 2
    End Function

    ''' <summary>
    ''' Check the values and return whether values are valid.
    ''' Show an ErrorProvider if the values are invalid.
    ''' </summary>
    ''' <returns>Whether the values are valid.</returns>
    Public Function CheckValues() As Boolean
        Return CheckValues(True)
    End Function
    ''' <summary>
    ''' Check the values and return whether values are valid.
    ''' Show an ErrorProvider if the values are invalid.
    ''' </summary>
    ''' <param name="displayErrorMessage">
    ''' Whether a MessageBox with an error message should appear.
    ''' <para>Set this property to False if you want to display the error message with your statusbar.</para></param>
    ''' <returns>Whether the values are valid.</returns>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
    Public Function CheckValues(ByVal displayErrorMessage As Boolean) As Boolean
        Dim message As String
        Dim caption As String = String.Empty
        Dim ctrl As Control
        ' The function name doubles as the result and turns False at the first invalid field.
        CheckValues = True

        For Each entryField As EntryField In myEntryFields
            ctrl = Me.EntryControl(entryField)
            If ctrl IsNot Nothing Then
                Try
                    ' Any exception from validation becomes the error text, so a failing check
                    ' marks the field instead of propagating.
                    message = entryField.Field.GetValueErrorMessage(DirectCast(ctrl, IDataControl).DatabaseValue)
                Catch ex As Exception
                    message = ex.Message
                End Try
                ' Every control's error is set, so an empty message clears an earlier mark.
                CtlErrorProvider.SetError(ctrl, message.Replace("&", "&&"))
                ' Only the first invalid field takes focus and supplies the message; later ones
                ' are just marked.
                If message.Length > 0 And CheckValues Then
                    caption = message
                    ctrl.Focus()
                    CheckValues = False
                End If
            End If
        Next

        If displayErrorMessage AndAlso Not CheckValues Then
            ' Requires a parent form, whose title becomes the caption; the first error message is
            ' the text.
            MessageBox.Show(Me, caption, Me.ParentForm.Text, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End If
    End Function

    Default Public ReadOnly Property DataControl(ByVal entryField As EntryField) As IDataControl
        Get
            ' Indexes the map directly, so an EntryField with no created control throws
            ' KeyNotFoundException, whereas EntryControl returns Nothing.
            Return DirectCast(Me.myEditableControlsByEntryField(entryField), IDataControl)
        End Get
    End Property

    Default Public ReadOnly Property DataControl(ByVal field As Field) As IDataControl
        Get
            ' Throws InvalidOperationException when the same Field occurs in more than one
            ' EntryField.
            Dim entryField As EntryField = Me.EntryFields(field)
            If entryField Is Nothing Then Return Nothing
            Return DataControl(entryField)
        End Get
    End Property

    Default Public ReadOnly Property DataControl(ByVal fieldName As String) As IDataControl
        Get
            Dim entryField As EntryField = Me.EntryFields(fieldName)
            If entryField Is Nothing Then Return Nothing
            Return DataControl(entryField)
        End Get
    End Property

    Public ReadOnly Property EntryControl(ByVal entryField As EntryField) As Control
        Get
            Dim ctrl As Control = Nothing
            Me.myEditableControlsByEntryField.TryGetValue(entryField, ctrl)
            Return ctrl
        End Get
    End Property

    Public ReadOnly Property EntryControl(ByVal field As Field) As Control
        Get
            Dim entryField As EntryField = Me.EntryFields(field)
            If entryField Is Nothing Then Return Nothing
            Return EntryControl(entryField)
        End Get
    End Property

    Public ReadOnly Property EntryControl(ByVal fieldName As String) As Control
        Get
            Dim entryField As EntryField = Me.EntryFields(fieldName)
            If entryField Is Nothing Then Return Nothing
            Return EntryControl(entryField)
        End Get
    End Property

    Public Property FieldValue(ByVal entryField As EntryField) As Object
        Get
            Return Me.DataControl(entryField).DatabaseValue
        End Get
        Set(ByVal Value As Object)
            Me.DataControl(entryField).DatabaseValue = Value
        End Set
    End Property

    Public Property FieldValue(ByVal field As Field) As Object
        Get
            ' DataControl returns Nothing for a Field outside EntryFields, so the Field must be
            ' present before DatabaseValue can be read or set.
            Return Me.DataControl(field).DatabaseValue
        End Get
        Set(ByVal Value As Object)
            Me.DataControl(field).DatabaseValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Return the value in the corresponding control or the value expressed by the given <paramref name="nullValue"/> (and Convert.IsDBNull) it contains a database NULL. You can use Field.GetNullValue().
    ''' </summary>
	''' <exception cref="InvalidCastException">See Convert.ToType(T).</exception>
    Public Function FieldValueTyped(Of T)(ByVal field As Field, ByVal nullValue As T) As T
        If field Is Nothing then Throw New ArgumentNullException("field")
        Dim value As Object = Me.FieldValue(field)
        If Convert.IsDBNull(value) Then
            Return nullValue
        End If
        Return CType(value, T)
    End Function

    ''' <summary>
    ''' <seealso cref="Field.GetFieldValueNullable(Of T)"/>
    ''' </summary>
    Public Function FieldValueNullable(Of T As Structure)(ByVal field As Field) As T?
        If field Is Nothing Then Throw New ArgumentNullException("field")
        Dim value As Object = Me.FieldValue(field)
        If Convert.IsDBNull(value) Then
            Return Nothing
        End If
        Return New Nullable(Of T)(CType(value, T))
    End Function

    Public Property FieldValue(ByVal fieldName As String) As Object
        Get
            Return Me.DataControl(fieldName).DatabaseValue
        End Get
        Set(ByVal Value As Object)
            Me.DataControl(fieldName).DatabaseValue = Value
        End Set
    End Property

    Public Sub ShowError(ByVal field As Field, ByVal message As String)
        If field Is Nothing Then Throw New ArgumentNullException("field")
        Dim ctrl As Control
        Dim fr As EntryField = EntryFields.Item(field)
        ' A Field not in EntryFields, or one without a control, is ignored without error.
        If fr Is Nothing OrElse Not myEditableControlsByEntryField.ContainsKey(fr) Then Return

        ctrl = myEditableControlsByEntryField(fr)

        If ctrl IsNot Nothing Then
            If message Is Nothing Then message = String.Empty
            ' The alignment is stored per control, so later CheckValues errors on the same control
            ' also show on the left.
            CtlErrorProvider.SetIconAlignment(ctrl, ErrorIconAlignment.MiddleLeft)
            CtlErrorProvider.SetError(ctrl, message.Replace("&", "&&"))
            ' An empty message clears the mark without moving focus.
            If message.Length > 0 Then ctrl.Focus()
        End If
    End Sub

    Public Sub ResetErrors()
        CtlErrorProvider.Clear()
    End Sub
#End Region

#Region "IFieldValueResolver implementation"
    Private ReadOnly Property FieldValueToResolve(ByVal field As Field) As Object Implements IFieldValueResolver.FieldValue
        Get
            ' DataControl(field) returns Nothing only for a Field absent from EntryFields. A Field
            ' in the list without a control throws from the map lookup instead.
            Dim result As IDataControl = Me.DataControl(field)
            If result Is Nothing Then
                Return DBNull.Value 'We cannot really resolve anything, but our value is surely NULL now
            Else
                Return result.DatabaseValue
            End If
        End Get
    End Property
#End Region

    Public Sub ReloadReferenceData()
        ' Only controls that implement IReferenceControl are reloaded.
        For Each Ctrl As IReferenceControl In myEditableControlsByEntryField.Values.OfType(Of IReferenceControl)()
            Ctrl.ReloadReferenceData()
        Next
    End Sub
End Class
