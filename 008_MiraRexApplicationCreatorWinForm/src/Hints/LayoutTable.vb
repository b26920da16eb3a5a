' Builds a grid description of where field labels, field editors, group headings, free text and
' nested grids go on a data form, then turns that description into a WinForms TableLayoutPanel. A
' LayoutTable holds cells keyed by row and column. Nested tables point back to their parent, so
' placed-field queries run over the whole tree from the root. The Place methods append cells, and
' PlaceFields lays out every not-yet-placed field, in one of two arrangements, inside a new nested
' table. TableEditorLayoutHint owns the root LayoutTable: CreateLayout or EnsureLayout must run
' before CustomLayout is used, and Check rejects duplicated fields before filling in the rest.
' FillTableEditor asks each cell for a control, binds it and sizes the columns.
Imports MiraRex.ApplicationCreator.HintTypes
Imports MiraRex.ApplicationCreator.FieldTypes
Imports System.Windows.Forms
Imports MiraRex.Utilities.Collections
Imports System.Diagnostics.CodeAnalysis
Imports MiraRex.WinForms.Controls
Imports System.Text

Namespace Hints
''' <summary>
''' One grid of cells for a single database Table. Nested grids use the same Table and keep this
''' instance as Parent, while the root has a Nothing parent.
''' </summary>
Public Class LayoutTable
	Private myTable As Table
	''' <summary>
	''' Cells are keyed by LayoutCellCoordinate and carry this table as their parent.
	''' </summary>
	Private myCells As New LayoutTableCellCollection(True, Me)

	Private myParent As LayoutTable

	''' <summary>
	''' parent may be Nothing for a root table; table is required.
	''' </summary>
	Public Sub New(ByVal parent As LayoutTable, ByVal table As Table)
		If table Is Nothing Then Throw New ArgumentNullException("table")

		myParent = parent
		myTable = table
	End Sub

	Public ReadOnly Property Parent() As LayoutTable
		Get
			Return myParent
		End Get
	End Property

	Public ReadOnly Property Table() As Table
		Get
			Return myTable
		End Get
	End Property

	''' <summary>
	''' Walks Parent links up to the table that has no parent, and returns Me for a root.
	''' </summary>
	Public Function GetRootTable() As LayoutTable
		Dim result As LayoutTable = Me
		Do While result.Parent IsNot Nothing
			result = result.Parent
		Loop
		Return result
	End Function

	''' <summary>
	''' Appends field to result, with one exception: a ReferenceField flagged
	''' SuppressDisplayForArbitraryRestrictions is silently dropped when its MasterTable is the
	''' table of any arbitrary restriction in the application's database.
	''' </summary>
	Private Sub AddField(ByVal field As Field, ByVal result As List(Of Field))
		Dim rf As ReferenceField = TryCast(field, ReferenceField)
		If rf IsNot Nothing AndAlso rf.SuppressDisplayForArbitraryRestrictions Then
			For Each res As ArbitraryRestriction In DefaultObjects.ApplicationDescription.Database.ArbitraryRestrictions
				If res.Table Is rf.MasterTable Then
					Return
				End If
			Next
		End If

		result.Add(field)
	End Sub

	''' <summary>
	''' Collects, in declaration order, the table's non-system, non-hidden fields and then the
	''' output fields of its runtime calculators, stopping at upToField, which is kept only when
	''' including is True. When upToField is among the table fields, the calculator outputs are not
	''' visited at all. A Nothing upToField matches no real field, so both lists are taken whole.
	''' Every field still passes the AddField filter.
	''' </summary>
	Public Function GetPlaceableFields(ByVal upToField As Field, ByVal including As Boolean) As IEnumerable(Of Field)
		'placeable fields: All fields of the table (except system fields, well maybe we should exclude fields with UI=WebDebug only)
		'and all fields of all runtime calculators that are not below the non-null upToField, if given
		'similar to TableView.GetPlacedFields
		Dim result As New List(Of Field)

		Dim found As Boolean

		For Each fld As Field In Table.Fields.Where(Function(f) Not f.IsSystemField AndAlso f.UserInterface <> Field.UserInterfaceOption.Hidden)
			If fld Is upToField Then
				If including Then
					AddField(fld, result)
				End If
				found = True
				Exit For
			Else
				AddField(fld, result)
			End If
		Next

		' Only reached when upToField was not among the table's own fields.
		If Not found Then
			For Each fld As Field In Table.RuntimeCalculators.GetAllOutputFields
				If fld Is upToField Then
					If including Then
						AddField(fld, result)
					End If
					Exit For
				Else
					AddField(fld, result)
				End If
			Next
		End If

		Return result
	End Function

	''' <summary>
	''' An empty or Nothing name means no limit; any other name is resolved through
	''' GetFieldOrSupplementalResultField.
	''' </summary>
	Public Function GetPlaceableFields(ByVal upToFieldName As String, ByVal including As Boolean) As IEnumerable(Of Field)
		If String.IsNullOrEmpty(upToFieldName) Then
			Return GetPlaceableFields(DirectCast(Nothing, Field), including)
		Else
			Return GetPlaceableFields(Table.GetFieldOrSupplementalResultField(upToFieldName), including)
		End If
	End Function

	''' <summary>
	''' Depth-first walk: FieldCell contents are collected and NestedTableCell contents are walked
	''' recursively, while label, group and text cells add nothing. A field placed twice appears
	''' twice.
	''' </summary>
	Private Sub AddPlacedFields(ByVal layoutTable As LayoutTable, ByVal result As List(Of Field))
		For Each _cell As LayoutTableCellBase In layoutTable.Cells
			Dim fc As FieldCell = TryCast(_cell, FieldCell)
			If fc IsNot Nothing Then
				result.Add(fc.Content)
			Else
				Dim ntc As NestedTableCell = TryCast(_cell, NestedTableCell)
				If ntc IsNot Nothing Then
					AddPlacedFields(ntc.Content, result)
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' Starts at the root, so fields placed in any sibling or nested table of the same tree count
	''' as placed, not only those in this table.
	''' </summary>
	Public Function GetPlacedFields() As IEnumerable(Of Field)
		Dim result As New List(Of Field)

		AddPlacedFields(GetRootTable(), result)

		Return result
	End Function

	''' <summary>
	''' Placeable fields up to upToField, minus those already placed anywhere in the tree, in
	''' placeable order. For example, with placeable A, B, C and B already placed, the result is A,
	''' C.
	''' </summary>
	Public Function GetUnplacedFields(ByVal upToField As Field, ByVal including As Boolean) As Collections.ObjectModel.Collection(Of Field)
		Dim placed As New HashSet(Of Field)(GetPlacedFields)
		Dim result As New Collections.ObjectModel.Collection(Of Field)
		For Each f As Field In GetPlaceableFields(upToField, including)
			If Not placed.Contains(f) Then
				result.Add(f)
			End If
		Next
		Return result
	End Function

	Public Function GetUnplacedFields(ByVal upToFieldName As String, ByVal including As Boolean) As Collections.ObjectModel.Collection(Of Field)
		If String.IsNullOrEmpty(upToFieldName) Then
			Return GetUnplacedFields(DirectCast(Nothing, Field), including)
		Else
			Return GetUnplacedFields(Table.GetFieldOrSupplementalResultField(upToFieldName), including)
		End If
	End Function

	Public ReadOnly Property Cells() As LayoutTableCellCollection
		Get
			Return myCells
		End Get
	End Property

	''' <summary>
	''' Highest used row index plus one, so empty rows in between still count: cells on rows 0 and 3
	''' give 4. RowSpan is not considered.
	''' </summary>
	Public Function GetRowCount() As Integer
		If Cells.Count = 0 Then
			Return 0
		Else
			Return Cells.Max(Function(cell) cell.Coordinate.Row) + 1
		End If
	End Function

	''' <summary>
	''' Same rule for columns: highest column index plus one, and 0 for an empty table.
	''' </summary>
	Public Function GetColumnCount() As Integer
		If Cells.Count = 0 Then
			Return 0
		Else
			Return Cells.Max(Function(cell) cell.Coordinate.Column) + 1
		End If
	End Function

	''' <summary>
	''' Resolves a name against the table's fields, then against the runtime calculators' fields.
	''' Because And binds tighter than OrElse, Nothing always throws, and an empty name throws only
	''' when acceptEmptyString is False. When it is True, an empty name returns Nothing, which the
	''' PlaceFields overloads read as no upper limit.
	''' </summary>
	Private Function FindField(ByVal fieldName As String, ByVal acceptEmptyString As Boolean) As Field
		If fieldName Is Nothing OrElse fieldName.Length = 0 And Not acceptEmptyString Then
			Throw New ArgumentNullException("fieldName")
		End If

		If fieldName.Length = 0 Then Return Nothing

		Dim result As Field = Table.Fields(fieldName)
		If result Is Nothing Then
			result = Table.RuntimeCalculators.FindField(fieldName)
		End If
		Return result
	End Function

	''' <summary>
	''' Creates the cell with this table as parent, adds it and returns it so the caller can set
	''' options such as ErrorNotificationCellCoordinate.
	''' </summary>
	Public Function PlaceField(ByVal row As Integer, ByVal column As Integer, ByVal field As Field) As FieldCell
		Dim cell As New FieldCell(Me, New LayoutCellCoordinate(row, column), field)
		Cells.Add(cell)
		Return cell
	End Function

	''' <summary>
	''' Uses FindField with acceptEmptyString False, so a Nothing or empty name throws
	''' ArgumentNullException.
	''' </summary>
	Public Function PlaceField(ByVal row As Integer, ByVal column As Integer, ByVal fieldName As String) As FieldCell
		Return PlaceField(row, column, FindField(fieldName, False))
	End Function

	Public Function PlaceFieldLabel(ByVal row As Integer, ByVal column As Integer, ByVal field As Field) As FieldLabelCell
		Dim cell As New FieldLabelCell(Me, New LayoutCellCoordinate(row, column), field)
		Cells.Add(cell)
		Return cell
	End Function

	Public Function PlaceFieldLabel(ByVal row As Integer, ByVal column As Integer, ByVal fieldName As String) As FieldLabelCell
		Return PlaceFieldLabel(row, column, FindField(fieldName, False))
	End Function

	Public Function PlaceGroupLabel(ByVal row As Integer, ByVal column As Integer, ByVal text As String) As GroupLabelCell
		If text Is Nothing Then Throw New ArgumentNullException("text")

		Dim result As New GroupLabelCell(Me, New LayoutCellCoordinate(row, column), text)
		Cells.Add(result)
		Return result
	End Function

	''' <summary>
	''' Appends the heading on a new row below every existing cell, at column 0.
	''' </summary>
	Public Function PlaceGroupLabel(ByVal text As String) As GroupLabelCell
		If text Is Nothing Then Throw New ArgumentNullException("text")

		Return PlaceGroupLabel(GetRowCount, 0, text)
	End Function

	''' <summary>
	''' Uses the text of the field's FieldGroupingHint; a field without one is rejected with
	''' ArgumentException.
	''' </summary>
	Public Function PlaceGroupLabel(ByVal row As Integer, ByVal column As Integer, ByVal field As Field) As GroupLabelCell
		If field Is Nothing Then Throw New ArgumentNullException("field")

		Dim fgh As FieldGroupingHint = field.Hints.FindFirst(Of FieldGroupingHint)()
		If fgh Is Nothing Then Throw New ArgumentException("This field does not have a FieldGroupingHint attached.", "field")

		Dim cell As New GroupLabelCell(Me, New LayoutCellCoordinate(row, column), fgh.Text)
		Cells.Add(cell)
		Return cell
	End Function

	Public Function PlaceGroupLabel(ByVal field As Field) As GroupLabelCell
		If field Is Nothing Then Throw New ArgumentNullException("field")
		Return PlaceGroupLabel(GetRowCount, 0, field)
	End Function

	Public Function PlaceGroupLabelByFieldName(ByVal row As Integer, ByVal column As Integer, ByVal fieldName As String) As GroupLabelCell
		If String.IsNullOrEmpty(fieldName) Then Throw New ArgumentNullException("fieldName")
		Return PlaceGroupLabel(row, column, Table.GetFieldOrSupplementalResultField(fieldName))
	End Function

	Public Function PlaceGroupLabelByFieldName(ByVal fieldName As String) As GroupLabelCell
		If String.IsNullOrEmpty(fieldName) Then Throw New ArgumentNullException("fieldName")
		Return PlaceGroupLabelByFieldName(GetRowCount, 0, fieldName)
	End Function

	Public Function PlaceText(ByVal row As Integer, ByVal column As Integer, ByVal text As String) As TextCell
		Dim tc As New TextCell(Me, New LayoutCellCoordinate(row, column), text)
		Cells.Add(tc)
		Return tc
	End Function

	''' <summary>
	''' The nested LayoutTable uses the same Table and this table as parent, so GetRootTable and
	''' GetPlacedFields reach through it.
	''' </summary>
	Public Function PlaceNestedTable(ByVal row As Integer, ByVal column As Integer) As NestedTableCell
		Dim cell As New NestedTableCell(Me, New LayoutCellCoordinate(row, column), New LayoutTable(Me, Table))
		Cells.Add(cell)
		Return cell
	End Function

	Public Function PlaceNestedTable() As NestedTableCell
		Return PlaceNestedTable(GetRowCount, 0)
	End Function

	''' <summary>
	''' Acts only at the start of a row. If the field has a FieldGroupingHint, a heading cell goes
	''' at (row, 0) and row is advanced through ByRef, so the field's own cells land below it. A
	''' grouped field reached at a later column gets no heading.
	''' </summary>
	Private Sub PlaceFieldGrouping(ByVal field As Field, ByVal target As LayoutTable, ByRef row As Integer, ByVal column As Integer)
		If column = 0 Then
			Dim fgh As FieldGroupingHint = field.Hints.FindFirst(Of FieldGroupingHint)()
			If fgh IsNot Nothing Then
				target.PlaceGroupLabel(row, column, fgh.Text)
				row += 1
			End If
		End If
	End Sub

	''' <summary>
	''' Arranges fields row by row in a new nested table appended at column 0 below the existing
	''' cells, and returns that cell. When fields is empty it returns Nothing and adds no cell.
	''' SideBySide needs an even column count of at least 2, because each field takes a label column
	''' and an editor column.
	''' </summary>
	Public Function PlaceFields(ByVal fields As IEnumerable(Of Field), ByVal columns As Integer, ByVal layout As TableEditorLayoutType) As NestedTableCell
		If fields Is Nothing Then Throw New ArgumentNullException("fields")
		If fields.Contains(Nothing) Then Throw New ArgumentException("fields must not contain Null elements.", "fields")

		If columns < 1 Then Throw New ArgumentOutOfRangeException("columns", "columns must be greater than 0.")
		If layout = TableEditorLayoutType.SideBySide AndAlso columns < 2 Then Throw New ArgumentOutOfRangeException("columns", "columns must at least be 2 with layout SideBySide.")
		If layout = TableEditorLayoutType.SideBySide AndAlso columns Mod 2 <> 0 Then Throw New ArgumentException("columns must be an even number with layout SideBySide.", "columns")

		If fields.Count > 0 Then
			Dim result As NestedTableCell = PlaceNestedTable()
			Dim cntt As LayoutTable = result.Content
			Dim row, column As Integer
			Dim maxCol As Integer = columns - 1
			Select Case layout
				' Each field takes two rows: the label at (row, column) targets its editor, and
				' the editor at (row+1, column) reports errors on the label. With columns = 2: A
				' gets label (0,0) and editor (1,0), B gets label (0,1) and editor (1,1), then C
				' starts at row 2.
				Case TableEditorLayoutType.LabelsAboveControls
					For Each fld As Field In fields
						PlaceFieldGrouping(fld, cntt, row, column)
						cntt.PlaceFieldLabel(row, column, fld).TargetCoordinate = New LayoutCellCoordinate(row + 1, column)
						cntt.PlaceField(row + 1, column, fld).ErrorNotificationCellCoordinate = New LayoutCellCoordinate(row, column)
						If column = maxCol Then
							row = row + 2
							column = 0
						Else
							column += 1
						End If
					Next
				' Label at column, editor at column+1. With columns = 4 (maxCol 3): field A uses
				' columns 0 and 1 and column becomes 2; field B uses 2 and 3, and since 2+1 = 3
				' the next field starts a new row at column 0.
				Case TableEditorLayoutType.SideBySide
					For Each fld As Field In fields
						PlaceFieldGrouping(fld, cntt, row, column)
						cntt.PlaceFieldLabel(row, column, fld).Underlined = True
						cntt.PlaceField(row, column + 1, fld)
						'column immer 2 erhöhen, row +1 wenn erreicht
						If column + 1 = maxCol Then
							row += 1
							column = 0
						Else
							column += 2
						End If
					Next
			End Select

			Return result
		Else
			Return Nothing
		End If
	End Function

	''' <summary>
	''' Only calculators registered with this table are accepted. Their output fields are placed
	''' whether or not they are already placed elsewhere.
	''' </summary>
	Public Function PlaceFields(ByVal calculator As IRuntimeCalculator, ByVal columns As Integer, ByVal layout As TableEditorLayoutType) As NestedTableCell
		If calculator Is Nothing Then Throw New ArgumentNullException("calculator")
		If Not Table.RuntimeCalculators.Contains(calculator) Then Throw New ArgumentException("This calculator doesn't belong to table " & Table.Name & ".", "calculator")

		Return PlaceFields(calculator.OutputFields, columns, layout)
	End Function

	''' <summary>
	''' Places every still-unplaced field up to upToField. Once all are placed, this adds nothing
	''' and returns Nothing.
	''' </summary>
	Public Function PlaceFields(ByVal upToField As Field, ByVal including As Boolean, ByVal columns As Integer, ByVal layout As TableEditorLayoutType) As NestedTableCell
		Return PlaceFields(GetUnplacedFields(upToField, including), columns, layout)
	End Function

	''' <summary>
	''' Defaults to SideBySide with one label-editor pair per row.
	''' </summary>
	Public Function PlaceFields(ByVal upToField As Field, ByVal including As Boolean) As NestedTableCell
		Return PlaceFields(upToField, including, 2, TableEditorLayoutType.SideBySide)
	End Function

	''' <summary>
	''' Defaults to LabelsAboveControls.
	''' </summary>
	Public Function PlaceFields(ByVal upToField As Field, ByVal including As Boolean, ByVal columns As Integer) As NestedTableCell
		Return PlaceFields(upToField, including, columns, TableEditorLayoutType.LabelsAboveControls)
	End Function

	''' <summary>
	''' An empty name means no upper limit, while Nothing throws; the same holds for the next two
	''' overloads.
	''' </summary>
	Public Function PlaceFields(ByVal upToFieldName As String, ByVal including As Boolean, ByVal columns As Integer, ByVal layout As TableEditorLayoutType) As NestedTableCell
		Return PlaceFields(FindField(upToFieldName, True), including, columns, layout)
	End Function

	Public Function PlaceFields(ByVal upToFieldName As String, ByVal including As Boolean) As NestedTableCell
		Return PlaceFields(FindField(upToFieldName, True), including)
	End Function

	Public Function PlaceFields(ByVal upToFieldName As String, ByVal including As Boolean, ByVal columns As Integer) As NestedTableCell
		Return PlaceFields(FindField(upToFieldName, True), including, columns, TableEditorLayoutType.LabelsAboveControls)
	End Function

	<SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
	Friend Sub FillTableEditor(ByVal args As FillTableEditorArgs)
		Dim result As New TableLayoutPanel()
		result.Margin = New Padding(0)
		' Counts come from the highest used indices, so empty rows or columns still exist in the
		' panel.
		result.RowCount = GetRowCount()
		result.ColumnCount = GetColumnCount()
		result.AutoSize = True
		result.AutoSizeMode = AutoSizeMode.GrowAndShrink

		' Columns holding at least one non-label control that came with a ControlCreatorInfo; only
		' these get percentage widths later.
		Dim controlPlacedInColumns As New HashSet(Of Integer)
		Dim columnLabelWidths(result.ColumnCount - 1) As Integer
		Dim columnNeededWidths(result.ColumnCount - 1) As Integer

		' Fülle die ganzen Controls in den Ersatz für die TableEditor mit FillTableEditor
		' Dafür muss jeweils auch ein neuer Args gemacht werden, mit verändertem DetailReferenceField und eben akktuellem Control bzw Tabelle
		For Each cell As LayoutTableCellBase In (From c As LayoutTableCellBase In Cells Order By c.Coordinate.Row, c.Coordinate.Column)
			' Einfach jede Zelle ausfüllen
			Dim layoutCellArgs As New FillTableEditorArgs(args.DataTable, args.DataForm, args.DetailReferenceField, args.IsEditable, args.RuntimeCalculatedFields, args.MaximumWidthControls, args.EditableControlsByField, args.ErrorProvidingControlsByEditableControl, args.ShortcutGenerator, args.ControlCreatorInfoCache)
			' Cells are visited in row, then column order. Each gets a fresh args object that
			' shares the outer collections and cache but starts with no Control,
			' ControlCreatorInfo or widths, so one cell's output cannot leak into the next.
			cell.FillTableEditor(layoutCellArgs)
			' A maximum-height control set by the cell is passed up to the caller's args.
			If layoutCellArgs.MaximumHeightControl IsNot Nothing Then
				args.MaximumHeightControl = layoutCellArgs.MaximumHeightControl
			End If

			If layoutCellArgs.Control IsNot Nothing Then
				result.Controls.Add(layoutCellArgs.Control)
				result.SetRow(layoutCellArgs.Control, cell.Coordinate.Row)
				result.SetColumn(layoutCellArgs.Control, cell.Coordinate.Column)
				result.SetRowSpan(layoutCellArgs.Control, cell.RowSpan)
				result.SetColumnSpan(layoutCellArgs.Control, cell.ColumnSpan)
				' Each column remembers its widest label and its widest needed width; labels are
				' later stretched to their column's label width.
				columnLabelWidths(cell.Coordinate.Column) = Math.Max(columnLabelWidths(cell.Coordinate.Column), layoutCellArgs.LabelWidth)
				columnNeededWidths(cell.Coordinate.Column) = Math.Max(columnNeededWidths(cell.Coordinate.Column), layoutCellArgs.NeededWidth)
				If layoutCellArgs.ControlCreatorInfo IsNot Nothing Then
					If layoutCellArgs.ControlCreatorInfo.WidthStyle = ControlCreatorInfo.SizeStyle.Maximum Then
						layoutCellArgs.MaximumWidthControls.Add(layoutCellArgs.Control)
					End If
					If layoutCellArgs.ControlCreatorInfo.HeightStyle = ControlCreatorInfo.SizeStyle.Maximum Then
						layoutCellArgs.MaximumHeightControl = layoutCellArgs.Control
					End If
					' Binds only when the creator named a bound property. Fields with no Parent
					' are bound to the Value of their entry in RuntimeCalculatedFields; other
					' fields are bound to the DataTable column named by the view's display field
					' for that field.
					If layoutCellArgs.ControlCreatorInfo.BoundProperty.Length > 0 Then
						If layoutCellArgs.ControlCreatorInfo.Field.Parent Is Nothing Then
							layoutCellArgs.Control.DataBindings.Add(layoutCellArgs.ControlCreatorInfo.BoundProperty, layoutCellArgs.RuntimeCalculatedFields.Item(layoutCellArgs.ControlCreatorInfo.Field), "Value")
						Else
							layoutCellArgs.Control.DataBindings.Add(layoutCellArgs.ControlCreatorInfo.BoundProperty, layoutCellArgs.DataTable, layoutCellArgs.DataForm.View.FindDisplayField(layoutCellArgs.ControlCreatorInfo.Field).Name)
						End If
					End If
					' Labels never make a column a control column.
					If Not (TypeOf layoutCellArgs.Control Is Label) Then controlPlacedInColumns.Add(cell.Coordinate.Column)
				End If
			End If
		Next

		' Second pass, run once all label widths are known. Group headings span every column and
		' stretch left to right, and other labels get their column's widest label width.
		For Each ctl As Control In result.Controls
			If TypeOf ctl Is Label Then
				Dim row As Integer = result.GetRow(ctl)
				Dim column As Integer = result.GetColumn(ctl)
				If TypeOf Cells(New LayoutCellCoordinate(row, column)) Is GroupLabelCell Then
					result.SetColumnSpan(ctl, result.ColumnCount)
					ctl.Anchor = AnchorStyles.Left Or AnchorStyles.Right
				Else
					ctl.Width = columnLabelWidths(result.GetColumn(ctl))
				End If
				' The cell at a FullSelectLabel's position must be a FieldLabelCell, or the
				' DirectCast throws. If that cell has a TargetCoordinate, the label is tied to
				' whatever control sits there, such as the editor one row below in
				' LabelsAboveControls. GetControlFromPosition takes the column first.
				Dim fsl As FullSelectLabel = TryCast(ctl, FullSelectLabel)
				If fsl IsNot Nothing Then
					Dim blc As FieldLabelCell = DirectCast(Cells(New LayoutCellCoordinate(result.GetRow(fsl), result.GetColumn(fsl))), FieldLabelCell)
					'dann als label eigenschaft fixedTarget soll auf tableEditor.GetControlFromPosition(blc.TargetCoordinate.value.column, blc.TargetCoordinate.value.row) gesetzt werden
					If blc.TargetCoordinate.HasValue Then
						fsl.FixedTargetControl = result.GetControlFromPosition(blc.TargetCoordinate.Value.Column, blc.TargetCoordinate.Value.Row)
					End If
				End If
			End If
		Next

		' save error providing control & editable control
		For Each cell As LayoutTableCellBase In Cells
			' Maps each field editor to the control that shows its errors: the control at
			' ErrorNotificationCellCoordinate when that is set and occupied, otherwise the editor
			' itself. The detail reference field is left out, so its editor gets no entry.
			' Dictionary.Add throws if a control is already a key.
			Dim fc As FieldCell = TryCast(cell, FieldCell)
			' wenn field hier DRF ist, dann darf es nicht in eine Ersatz TableEditor, dann funzt error provider nicht, bzw falsch
			' Bei grouped ReferenceEditor gabs da Probleme. Es soll stattdessen nicht in liste der editablecontrols, kein error provider!
			If fc IsNot Nothing AndAlso fc.Content IsNot args.DetailReferenceField Then
				Dim ctlKey As Control = result.GetControlFromPosition(fc.Coordinate.Column, fc.Coordinate.Row)
				If ctlKey IsNot Nothing Then
					If Not fc.ErrorNotificationCellCoordinate.HasValue Then
						args.ErrorProvidingControlsByEditableControl.Add(ctlKey, ctlKey)
					Else
						Dim ctlValue As Control = result.GetControlFromPosition(fc.ErrorNotificationCellCoordinate.Value.Column, fc.ErrorNotificationCellCoordinate.Value.Row)
						If ctlValue Is Nothing Then
							args.ErrorProvidingControlsByEditableControl.Add(ctlKey, ctlKey)
						Else
							args.ErrorProvidingControlsByEditableControl.Add(ctlKey, ctlValue)
						End If
					End If
				End If
			End If
		Next

		' Damit die Grids immer gleich groß angezeigt werden und fix aufgeteilt werden
		Dim widthFraction As Single
		' Percentage columns share the space equally. With 4 columns of which 2 hold controls,
		' each gets 1/(4-2) = 0.5; when every column holds a control, each gets 1/4. Columns
		' without controls size to their content.
		If result.ColumnCount > controlPlacedInColumns.Count Then
			widthFraction = 1.0! / (result.ColumnCount - controlPlacedInColumns.Count)
		Else
			widthFraction = 1.0! / result.ColumnCount
		End If

		For i As Integer = 0 To result.ColumnCount - 1
			Dim width As New ColumnStyle()
			If controlPlacedInColumns.Contains(i) Then
				width.SizeType = SizeType.Percent
				width.Width = widthFraction
			Else
				width.SizeType = SizeType.AutoSize
			End If
			result.ColumnStyles.Add(width)
		Next
		' Sum of the per-column maxima: columns needing 80 and 120 give 200.
		args.NeededWidth = columnNeededWidths.Sum
		args.Control = result
	End Sub

End Class

''' <summary>
''' Hint for a DataFormBase holding the table editor layout type and a NavigationOnly flag. The
''' parameterless constructor leaves Layout at the enum's zero value.
''' </summary>
Public Class TableEditorHint
	Inherits HintBase

	Private myLayout As TableEditorLayoutType

	Public Sub New()
	End Sub


	Public Sub New(ByVal layout As TableEditorLayoutType)
		myLayout = layout
	End Sub

	Public Property Layout() As TableEditorLayoutType
		Get
			Return myLayout
		End Get
		Set(ByVal value As TableEditorLayoutType)
			myLayout = value
		End Set
	End Property

	Public Property NavigationOnly() As Boolean
		Get
			Return myNavigationOnly
		End Get
		Set(ByVal value As Boolean)
			myNavigationOnly = value
		End Set
	End Property
	Private myNavigationOnly As Boolean


	''' <summary>
	''' Looks up a TableEditorHint in hints through HintBase.Find and casts the result.
	''' </summary>
	Public Shared Shadows Function Find(ByVal hints As HintBaseCollection) As TableEditorHint
		Return DirectCast(HintBase.Find(hints, GetType(TableEditorHint)), TableEditorHint)
	End Function

	Public Overrides Function IsApplicableToType(ByVal targetParent As IHintable) As Boolean
		Return TypeOf targetParent Is DataFormBase
	End Function
End Class

''' <summary>
''' Adds a custom LayoutTable to the hint. Until CreateLayout or EnsureLayout runs, CustomLayout is
''' Nothing and Check skips the layout checks.
''' </summary>
Public Class TableEditorLayoutHint
	Inherits TableEditorHint

	Public Sub New()
	End Sub

	Public Sub New(ByVal layout As TableEditorLayoutType)
		MyBase.New(layout)
	End Sub

	Public Overrides Function IsApplicableToType(ByVal targetParent As IHintable) As Boolean
		Return TypeOf targetParent Is DataFormBase
	End Function

	''' <summary>
	''' Replaces any earlier layout with a fresh root table that has no parent.
	''' </summary>
	Public Function CreateLayout(ByVal table As Table) As LayoutTable
		If table Is Nothing Then Throw New ArgumentNullException("table")
		myCustomLayout = New LayoutTable(Nothing, table)
		Return myCustomLayout
	End Function

	''' <summary>
	''' Places all still-unplaced fields of the layout's table in a new nested table: one column for
	''' LabelsAboveControls, one label-editor pair per row for SideBySide. Other Layout values place
	''' nothing. CustomLayout must already exist.
	''' </summary>
	Private Sub PlaceRemainingFields()
		Select Case Layout
			Case TableEditorLayoutType.LabelsAboveControls
				CustomLayout.PlaceFields(DirectCast(Nothing, Field), False, 1, TableEditorLayoutType.LabelsAboveControls)
			Case TableEditorLayoutType.SideBySide
				CustomLayout.PlaceFields(DirectCast(Nothing, Field), False, 2, TableEditorLayoutType.SideBySide)
		End Select
	End Sub

	''' <summary>
	''' Creates the layout only when it is missing, then fills in unplaced fields. Repeated calls
	''' add nothing once every placeable field is placed, and table is not used when a layout
	''' already exists.
	''' </summary>
	Public Function EnsureLayout(ByVal table As Table) As LayoutTable
		If table Is Nothing Then Throw New ArgumentNullException("table")

		If CustomLayout Is Nothing Then
			CreateLayout(table)
		End If

		PlaceRemainingFields()

		Return CustomLayout
	End Function

	Private myCustomLayout As LayoutTable
	Public ReadOnly Property CustomLayout() As LayoutTable
		Get
			Return myCustomLayout
		End Get
	End Property

	''' <summary>
	''' Fails when any field sits in more than one FieldCell of the layout tree, and the message
	''' lists each duplicate as count * field, for example 2 * X. Without duplicates the remaining
	''' fields are placed, so Check also changes the layout.
	''' </summary>
	Public Overrides Sub Check()
		MyBase.Check()

		If CustomLayout IsNot Nothing Then
			'kontrollieren, dass kein Field zweimal vorkommt
			Dim placed As IEnumerable(Of Field) = CustomLayout.GetPlacedFields()
			' Groups placed fields by reference and keeps only the groups with more than one
			' entry.
			Dim duplicates = _
				From Field In placed _
				Group Field By Field Into Count() _
				Where Count > 1
			If duplicates.FirstOrDefault Is Nothing Then
				PlaceRemainingFields()
			Else
				Dim sb As New StringBuilder
				For Each fc In duplicates
					If sb.Length = 0 Then
						sb.Append("The following fields are placed multiple times: ")
					Else
						sb.Append(", ")
					End If
					sb.Append(fc.Count)
					sb.Append(" * ")
					sb.Append(fc.Field.ToString)
				Next
				Throw New CheckFailureException(sb.ToString)
			End If
		End If
	End Sub
End Class

''' <summary>
''' Hint for a DataFormBase choosing how its preferred size is treated; IgnorePreferredHeight is a
''' Boolean view of HeightPreference.
''' </summary>
Public Class DataFormBaseLayoutHint
	Inherits HintBase

	Public Enum SizePreference
		Normal
		IgnorePreferredHeight
		MinimalSize
		MaximalSize
	End Enum

	Public Sub New(ByVal ignorePreferredHeight As Boolean)
		If ignorePreferredHeight Then
			myHeightPreference = SizePreference.IgnorePreferredHeight
		Else
			myHeightPreference = SizePreference.Normal
		End If

	End Sub
	Public Sub New(ByVal heightPreference As SizePreference)
		myHeightPreference = heightPreference
	End Sub


	''' <summary>
	''' True only for IgnorePreferredHeight. Setting False resets to Normal, which also discards
	''' MinimalSize or MaximalSize.
	''' </summary>
	Public Property IgnorePreferredHeight() As Boolean
		Get
			Return myHeightPreference = SizePreference.IgnorePreferredHeight
		End Get
		Set(ByVal value As Boolean)
			If value Then
				myHeightPreference = SizePreference.IgnorePreferredHeight
			Else
				myHeightPreference = SizePreference.Normal
			End If
		End Set
	End Property

	Public Property HeightPreference() As SizePreference
		Get
			Return myHeightPreference
		End Get
		Set(ByVal value As SizePreference)
			myHeightPreference = value
		End Set
	End Property
	Private myHeightPreference As SizePreference

	Public Shared Shadows Function Find(ByVal hints As HintBaseCollection) As DataFormBaseLayoutHint
		Return DirectCast(HintBase.Find(hints, GetType(DataFormBaseLayoutHint)), DataFormBaseLayoutHint)
	End Function


	Public Overrides Function IsApplicableToType(ByVal targetParent As IHintable) As Boolean
		Return TypeOf targetParent Is DataFormBase
	End Function

End Class

End Namespace
