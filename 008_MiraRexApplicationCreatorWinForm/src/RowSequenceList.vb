Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Windows.Forms
Imports MiraRex.WinForms.StandardForms

''' <summary>
''' Implementiert eine Listbox mit Buttons zum Verrücken der Einträge.
''' </summary>
Friend Class RowSequenceList


	''' <summary>
	''' Sentinel for "no pending selection". -1 cannot serve here because it is a valid value
	''' meaning no selection.
	''' </summary>
	Private Const NoDelayedSelectedIndex As Integer = Integer.MinValue

	Private myItems As New StringCollection()
	Private mySequencingEnabled As Boolean
	Private ignoreSelectedIndexChanged As Boolean
	Private myInsertItemEnabled As Boolean
	Private delayedSelectedIndex As Integer = NoDelayedSelectedIndex

	''' <summary>
	''' Tritt auf, wenn die Eigenschaft <see cref="SelectedIndex"/> geändert wurde.
	''' </summary>
	Public Event SelectedIndexChanged As EventHandler

	''' <summary>
	''' Löst das Ereignis <see cref="SelectedIndexChanged"/> aus.
	''' </summary>
	Protected Sub OnSelectedIndexChanged()
		RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
	End Sub

	''' <summary>
	''' Tritt auf, wenn ein Eintrag in der Liste verschoben werden soll.
	''' </summary>
	Public Event ItemMoved As EventHandler(Of DragDropListBoxItemMovedEventArgs)

	''' <summary>
	''' Löst das Ereignis <see cref="ItemMoved"/> aus.
	''' </summary>
	''' <param name="e">Angabe der Bewegung der Einträge.</param>
	Protected Sub OnItemMoved(ByVal e As DragDropListBoxItemMovedEventArgs)
		RaiseEvent ItemMoved(Me, e)
	End Sub

	''' <summary>
	''' Tritt auf, wenn der Benutzer angefordert hat, einen neuen Eintrag an der 
	''' aktuellen Position einzufügen.
	''' </summary>
	Public Event InsertItem As EventHandler

	''' <summary>
	''' Löst das Ereignis <see cref="InsertItem"/> aus.
	''' </summary>
	Protected Sub OnInsertItem()
		RaiseEvent InsertItem(Me, EventArgs.Empty)
	End Sub

	''' <summary>
	''' Aktualisiert die Verfügbarkeit der Buttons.
	''' </summary>
	Public Sub EnableButtons()
		' Insert needs InsertItemEnabled and at least one entry. Down needs a selection that
		' is not the last one: with 3 entries, index 2 disables it.
		cButtonInsert.Enabled = (InsertItemEnabled And (cListBox.Items.Count > 0))
		cButtonUp.Enabled = (Me.SelectedIndex > 0)
		cButtonDown.Enabled = (Me.SelectedIndex >= 0) And (Me.SelectedIndex < cListBox.Items.Count - 1)
	End Sub

	''' <summary>
	''' The list is not reordered here. The ItemMoved handler must move the entry in the bound
	''' data. Targets outside the item range do nothing.
	''' </summary>
	Private Sub MoveItem(offset As Integer, saveTopIndex As Boolean)

		Dim newIndex As Integer = SelectedIndex + offset

		If (newIndex >= 0) And (newIndex < myItems.Count) Then

			' Suppresses the list box's SelectedIndexChanged while the handler rearranges the
			' data, so buttons and listeners are not updated mid-move.
			ignoreSelectedIndexChanged = True

			If (saveTopIndex) Then
				cListBox.SaveTopIndex()
			End If

			OnItemMoved(New DragDropListBoxItemMovedEventArgs(SelectedIndex, newIndex))

			If (saveTopIndex) Then
				cListBox.RestoreTopIndex()
			End If

			ignoreSelectedIndexChanged = False
			' The buttons are refreshed once, after the move is complete.
			EnableButtons()
		End If
	End Sub

	Private Sub SetInsertText(ByVal text As String, ByVal fontName As String)
		With cButtonInsert
			' Touches the button only when the text or font differs, so repeated Resize events
			' do not create a new Font each time.
			If ((.Text <> text) Or (.Font.Name <> fontName)) Then
				.SuspendLayout()
				.Text = text
				If (.Font.Name <> fontName) Then
					.Font = New Font(fontName, .Font.Size)
				End If
				.ResumeLayout()
			End If
		End With
	End Sub

	Private Sub RowSequenceList_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
		If ((delayedSelectedIndex <> NoDelayedSelectedIndex) AndAlso Me.Visible) Then
			SelectedIndex = delayedSelectedIndex
		End If
	End Sub

	Private Sub cListBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cListBox.SelectedIndexChanged
		If (Not ignoreSelectedIndexChanged) Then
			EnableButtons()
			OnSelectedIndexChanged()
		End If
	End Sub

	Private Sub cListBox_ItemMoved(sender As Object, e As DragDropListBoxItemMovedEventArgs) Handles cListBox.ItemMoved
		OnItemMoved(e)
	End Sub

	Private Sub cButtonInsert_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles cButtonInsert.Resize
		' With the designer's up-button width of 32: below 32 pixels a single symbol is shown,
		' below 80 the short text, otherwise the full text. The insert button starts 88 wide.
		If (cButtonInsert.Width < cButtonUp.Width) Then
			SetInsertText("X", "Symbol")
		ElseIf (cButtonInsert.Width < 2.5 * cButtonUp.Width) Then
			SetInsertText("Einf.", "Microsoft Sans Serif")
		Else
			SetInsertText("Einfügen", "Microsoft Sans Serif")
		End If
	End Sub

	Private Sub cButtonInsert_Click(sender As Object, e As EventArgs) Handles cButtonInsert.Click
		OnInsertItem()
	End Sub

	Private Sub cButtonUp_Click(sender As Object, e As EventArgs) Handles cButtonUp.Click
		MoveItem(-1, True)
	End Sub

	Private Sub cButtonDown_Click(sender As Object, e As EventArgs) Handles cButtonDown.Click
		MoveItem(+1, False)
	End Sub

	Public Property Items As StringCollection
		Get
			Return myItems
		End Get
		Set(value As StringCollection)
			If (value Is Nothing) Then
				Throw New ArgumentNullException("Items")
			End If
			' The initial empty collection is never bound. Only assigning Items sets the data
			' source.
			myItems = value
			cListBox.DataSource = Items
		End Set
	End Property

	''' <summary>
	''' While a selection is pending for a hidden list box, the pending value is returned.
	''' VisibleChanged applies it once the control is visible.
	''' </summary>
	Public Property SelectedIndex As Integer
		Get
			If (delayedSelectedIndex = NoDelayedSelectedIndex) Then
				Return cListBox.SelectedIndex
			Else
				Return delayedSelectedIndex
			End If
		End Get
		Set(value As Integer)
			' Values outside -1..Count-1 are ignored without notice. -1 clears the selection.
			If ((value >= -1) And (value < cListBox.Items.Count)) Then
				If (cListBox.Visible) Then
					delayedSelectedIndex = NoDelayedSelectedIndex
					cListBox.SelectedIndex = value
				Else
					delayedSelectedIndex = value
				End If
			End If
		End Set
	End Property

	''' <summary>
	''' Liefert oder legt fest, ob das Sequenzierfeature aktiviert ist.
	''' </summary>
	Public Property SequencingEnabled As Boolean
		Get
			Return mySequencingEnabled
		End Get
		Set(value As Boolean)
			If (value <> mySequencingEnabled) Then
				cButtonInsert.Visible = value
				cButtonUp.Visible = value
				cButtonDown.Visible = value
				cListBox.DraggingEnabled = value
				If (value) Then
					' The list box Top is used as the margin above, between and below. With
					' buttons: 152 - 3*8 - 24 = 104. Without buttons: 152 - 2*8 = 136.
					cListBox.Height = Me.Height - (3 * cListBox.Top) - cButtonInsert.Height
				Else
					cListBox.Height = Me.Height - (2 * cListBox.Top)
				End If
				mySequencingEnabled = value
			End If
		End Set
	End Property

	Public Property InsertItemEnabled As Boolean
		Get
			Return myInsertItemEnabled
		End Get
		Set(value As Boolean)
			myInsertItemEnabled = value
			EnableButtons()
		End Set
	End Property


	''' <summary>
	''' Erzeugt ein neues Steuerelement.
	''' </summary>
	Public Sub New()
		' This call is required by the Windows Form Designer.
		InitializeComponent()
		' Scaling must follow InitializeComponent, because it acts on the controls created
		' there.
		VisualStyleForm.ScaleControlToScaleFactor(Me)
	End Sub

End Class
