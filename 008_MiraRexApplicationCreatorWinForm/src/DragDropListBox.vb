' A list box bound to a StringCollection whose items the user can reorder by dragging with the
' mouse. Mouse down snapshots the items and the start index. Each mouse move rewrites the bound
' collection so the dragged item sits at the current selection. Mouse up raises ItemMoved and
' restores the snapshot unless a handler sets IsAllowed; Escape restores it too. Selection-change
' events are held back while dragging and raised once at the end.
Imports System.Windows.Forms


Friend Class DragDropListBox
	Inherits System.Windows.Forms.ListBox


	''' <summary>
	''' DataSource must be a StringCollection, otherwise the cast throws.
	''' </summary>
	Private Shadows Sub SetItem(ByVal index As Integer, ByVal text As String)
		CType(Me.DataSource, System.Collections.Specialized.StringCollection)(index) = text
	End Sub

	''' <summary>
	''' Refreshing the binding can move the selection, so the index is saved and put back.
	''' </summary>
	Private Sub FillData()
		Dim idx As Integer = Me.SelectedIndex
		Me.DataManager.Refresh()
		Me.SelectedIndex = idx
		Me.EndUpdate()
	End Sub
	Private Sub RestoreItems()
		For i As Integer = 0 To Me.Items.Count - 1
			SetItem(i, savedItems(i))
		Next
		FillData()
		Me.SelectedIndex = Me.dragStartIndex
	End Sub

	''' <summary>
	''' Suppressed while dragging because every mouse move changes the selection.
	''' </summary>
	Protected Overrides Sub OnSelectedIndexChanged(ByVal e As System.EventArgs)
		If Not isDragging Then
			MyBase.OnSelectedIndexChanged(e)
		End If
	End Sub

	Private isDragging As Boolean
	Private dragStartIndex As Integer
	Private savedItems() As String

	Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
		MyBase.OnMouseDown(e)
		If Me.DraggingEnabled Then
			ReDim savedItems(Me.Items.Count - 1)
			Me.Items.CopyTo(savedItems, 0)
			dragStartIndex = Me.SelectedIndex
			oldIndex = dragStartIndex
			Me.Cursor = Cursors.SizeNS
			isDragging = True
		End If
	End Sub

	Private oldIndex As Integer
	Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
		MyBase.OnMouseMove(e)
		If isDragging Then
			Dim idx As Integer = Me.SelectedIndex
			If Not idx = oldIndex Then
				Dim target As Integer = idx
				' Steps one slot at a time, putting the dragged item at the new slot and refilling
				' the slot it left: with the neighbour's original when moving away from the start,
				' or with that slot's own original when moving back. For example, dragging B in
				' A,B,C,D from 1 to 3 gives A,C,D,B.
				Do While oldIndex <> target
					idx = oldIndex + Math.Sign(target - oldIndex)
					SetItem(idx, savedItems(Me.dragStartIndex))
					If idx > oldIndex And idx <= Me.dragStartIndex Then
						SetItem(oldIndex, savedItems(oldIndex))
					ElseIf idx < oldIndex And idx >= Me.dragStartIndex Then
						SetItem(oldIndex, savedItems(oldIndex))
					Else
						SetItem(oldIndex, savedItems(idx))
					End If
					oldIndex = idx
				Loop
				FillData()
			End If
		End If
	End Sub

	Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
		MyBase.OnMouseUp(e)
		If isDragging Then
			Me.Cursor = Cursors.Default
			isDragging = False
			If Me.dragStartIndex = Me.SelectedIndex Then
				OnSelectedIndexChanged(System.EventArgs.Empty)
			Else
				Dim args As DragDropListBoxItemMovedEventArgs = New DragDropListBoxItemMovedEventArgs(Me.dragStartIndex, Me.SelectedIndex)
				OnItemMoved(args)
				' IsAllowed defaults to False, so a handler must set it to True to keep the move.
				If args.IsAllowed = True Then
					OnSelectedIndexChanged(System.EventArgs.Empty)
				Else
					RestoreItems()
				End If
			End If
		End If
	End Sub

	Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
		MyBase.OnKeyDown(e)
		If Me.isDragging And e.KeyCode = Keys.Escape Then
			Me.Cursor = Cursors.Default
			Me.isDragging = False
			RestoreItems()
		End If
	End Sub



	Private myDraggingEnabled As Boolean
	Public Property DraggingEnabled() As Boolean
		Get
			Return (myDraggingEnabled)
		End Get
		Set(ByVal Value As Boolean)
			myDraggingEnabled = Value
		End Set
	End Property

	Public Event ItemMoved As EventHandler(Of DragDropListBoxItemMovedEventArgs)
	Protected Sub OnItemMoved(ByVal e As DragDropListBoxItemMovedEventArgs)
		RaiseEvent ItemMoved(Me, e)
	End Sub


	Private oldTopIndex As Integer
	Public Sub SaveTopIndex()
		oldTopIndex = Me.TopIndex
	End Sub
	''' <summary>
	''' Lowers the saved top index to the selection so the selected item stays visible, and skips it
	''' if it lies past the last item.
	''' </summary>
	Public Sub RestoreTopIndex()
		If Me.oldTopIndex > Me.SelectedIndex Then
			Me.oldTopIndex = Me.SelectedIndex
		End If
		If Me.oldTopIndex < Me.Items.Count Then
			Me.TopIndex = Me.oldTopIndex
		End If
	End Sub

End Class

Friend Class DragDropListBoxItemMovedEventArgs
	Inherits System.EventArgs

	Public Sub New(ByVal fromIndex As Integer, ByVal toIndex As Integer)
		MyBase.New()
		Me.myFromIndex = fromIndex
		Me.myToIndex = toIndex
	End Sub

	Private myFromIndex As Integer
	Public ReadOnly Property FromIndex() As Integer
		Get
			Return (myFromIndex)
		End Get
	End Property

	Private myToIndex As Integer
	Public ReadOnly Property ToIndex() As Integer
		Get
			Return (myToIndex)
		End Get
	End Property

	Private myIsAllowed As Boolean
	Public Property IsAllowed() As Boolean
		Get
			Return (myIsAllowed)
		End Get
		Set(ByVal Value As Boolean)
			myIsAllowed = Value
		End Set
	End Property

End Class
