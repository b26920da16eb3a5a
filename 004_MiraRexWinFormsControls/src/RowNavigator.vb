''' <summary>
''' A record-navigation bar that shows a current row number and a row count and turns button clicks
''' and typed row numbers into events (MoveToRow, AddNewRow, FindRow, DeleteCurrentRow) for the
''' hosting code to act on. A move only raises MoveToRow and changes nothing itself; the displayed
''' position changes only when RowNumber, RowCount or SetRowCountAndNumber is set, and each of these
''' refreshes the text boxes and button states through EnableButtons. On every resize, the New,
''' Search and Delete buttons switch between text captions at their designed widths and square
''' symbol captions, so that the row-count box keeps a minimum width.
''' </summary>
Public Class RowNavigator
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Carries the zero-based index of the row a navigation action asks for.
    ''' </summary>
    Public Class MoveToRowEventArgs
        Inherits EventArgs

        Private myTargetRowNumber As Integer

        Friend Sub New(ByVal targetRowNumber As Integer)
            Me.myTargetRowNumber = targetRowNumber
        End Sub

        Public ReadOnly Property TargetRowNumber() As Integer
            Get
                Return Me.myTargetRowNumber
            End Get
        End Property
    End Class

    Public Event MoveToRow As EventHandler(Of MoveToRowEventArgs)
    ''' <summary>
    ''' Targets outside 0 to RowCount-1 throw. EnableButtons disables the buttons that would produce
    ''' such targets; for example, Previous at row 0 would pass -1.
    ''' </summary>
    Protected Sub OnMoveToRow(ByVal targetRowNumber As Integer)
        If targetRowNumber < 0 Or targetRowNumber >= Me.myRowCount Then
            Throw New ArgumentOutOfRangeException("targetRowNumber")
        End If

        RaiseEvent MoveToRow(Me, New MoveToRowEventArgs(targetRowNumber))
    End Sub

    Public Event AddNewRow As EventHandler
    Protected Sub OnAddNewRow()
        RaiseEvent AddNewRow(Me, EventArgs.Empty)
    End Sub

    Public Event FindRow As EventHandler
    Protected Sub OnFindRow()
        RaiseEvent FindRow(Me, EventArgs.Empty)
    End Sub

    Public Event DeleteCurrentRow As EventHandler
    Protected Sub OnDeleteCurrentRow()
        RaiseEvent DeleteCurrentRow(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The smallest width the row-count box may have before buttons collapse to symbols. It is 64
    ''' scaled by the form scaling factor, so a factor of 1.5 gives 96.
    ''' </summary>
    Private myMinimumRowCountLabelWidth As Integer = CInt(64 * MiraRex.WinForms.StandardForms.VisualStyleForm.FormScalingFactor)

    Private myRowCount As Integer = 0
    ''' <summary>
    ''' Zero-based. The RowNumber setter also accepts -1, which EnableButtons treats as no current
    ''' row, blanking the text boxes and disabling Delete.
    ''' </summary>
    Private myRowNumber As Integer = 0
    Private myEnableNew As Boolean
    Private myEnableDelete As Boolean
    Private myEnableFind As Boolean

    ''' <summary>
    ''' Derives every position-dependent control state from myRowNumber, myRowCount and
    ''' myEnableDelete, so it must run after any of them changes.
    ''' </summary>
    Private Sub EnableButtons()
        Me.cBtnMoveFirst.Enabled = Me.myRowNumber > 0
        Me.cBtnMovePrevious.Enabled = Me.myRowNumber > 0

        Me.cTxtRowNumber.Enabled = Me.myRowCount > 1
        If Me.myRowNumber >= 0 And Me.myRowNumber < Me.myRowCount Then
            ' The display is one-based, so index 3 of 10 rows shows "4" and " von 10". N0 adds
            ' group separators, which the parse in cTxtRowNumber_KeyDown accepts through
            ' AllowThousands.
            Me.cTxtRowNumber.Text = String.Format("{0:N0}", Me.myRowNumber + 1)
            Me.cTxtRowCount.Text = String.Format(" von {0:N0}", Me.myRowCount)
        Else
            Me.cTxtRowNumber.Text = String.Empty
            Me.cTxtRowCount.Text = String.Empty
        End If

        ' With 0 rows, 0 < -1 is false, so Next and Last are disabled. With index 9 of 10 rows, 9
        ' < 9 is false as well.
        Me.cBtnMoveNext.Enabled = Me.myRowNumber < Me.myRowCount - 1
        Me.cBtnMoveLast.Enabled = Me.myRowNumber < Me.myRowCount - 1

        Me.cBtnDelete.Enabled = Me.myEnableDelete And _
            Me.myRowNumber >= 0 And Me.myRowNumber < Me.myRowCount
    End Sub

    ''' <summary>
    ''' Each property is assigned only when it differs, so repeated resizes do not create a new Font
    ''' or reassign unchanged values. A changed font keeps the button's current size.
    ''' </summary>
    Private Sub SetCaption(ByVal btn As System.Windows.Forms.Button, _
        ByVal text As String, ByVal fontName As String, ByVal width As Integer)
        If btn.Text <> text Then
            btn.Text = text
        End If
        If btn.Font.Name <> fontName Then
            btn.Font = New System.Drawing.Font(fontName, btn.Font.Size)
        End If
        If btn.Width <> width Then
            btn.Width = width
        End If
    End Sub

    Private Sub RowNavigator_KeyPress(ByVal sender As Object, _
                                      ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress

        Debug.Print(e.KeyChar.ToString())

    End Sub

    Private Sub RowNavigator_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
        Me.ResizeButtons()
    End Sub

    Private Sub cBtnMoveFirst_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cBtnMoveFirst.Click
        Me.OnMoveToRow(0)
    End Sub

    Private Sub cBtnMovePrevious_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cBtnMovePrevious.Click
        Me.OnMoveToRow(Me.myRowNumber - 1)
    End Sub

    ''' <summary>
    ''' Set by KeyDown and read by KeyPress, so that the character produced by the same Enter
    ''' keystroke is also swallowed and never reaches the text box.
    ''' </summary>
    Private keyDownWasHandled As Boolean

    Private Sub cTxtRowNumber_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cTxtRowNumber.KeyDown
        Me.keyDownWasHandled = False
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Return Then
            Me.keyDownWasHandled = True
            e.Handled = True
            Try
                ' The typed number is one-based. Under a culture using comma grouping, "2,000"
                ' parses to 2000 and gives index 1999.
                Dim targetRowNumber As Integer = Integer.Parse(Me.cTxtRowNumber.Text, _
                    System.Globalization.NumberStyles.Integer Or System.Globalization.NumberStyles.AllowThousands) - 1
                ' Checking the range here means typed input only beeps when out of range, instead
                ' of reaching the exception in OnMoveToRow.
                If targetRowNumber >= 0 And targetRowNumber < Me.myRowCount Then
                    Me.OnMoveToRow(targetRowNumber)
                Else : Beep()
                End If
            Catch ex As FormatException
                Beep()
            Catch ex As OverflowException
                Beep()
            Finally
                ' Runs for both valid and invalid input. It rewrites the text box from
                ' myRowNumber, so rejected text is replaced by the current position.
                Me.EnableButtons()
            End Try
        End If
    End Sub

    Private Sub cTxtRowNumber_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cTxtRowNumber.KeyPress
        e.Handled = Me.keyDownWasHandled
    End Sub

    Private Sub cTxtRowNumber_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles cTxtRowNumber.Leave
        ' Leaving the box without pressing Enter discards the typed number and restores the
        ' current position.
        Me.EnableButtons()
    End Sub

    Private Sub cBtnMoveNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cBtnMoveNext.Click
        Me.OnMoveToRow(Me.myRowNumber + 1)
    End Sub

    Private Sub cBtnMoveLast_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cBtnMoveLast.Click
        Me.OnMoveToRow(Me.myRowCount - 1)
    End Sub

    Private Sub cBtnNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cBtnNew.Click
        Me.OnAddNewRow()
    End Sub

    Private Sub cBtnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cBtnSearch.Click
        Me.OnFindRow()
    End Sub

    Private Sub cBtnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cBtnDelete.Click
        Me.OnDeleteCurrentRow()
    End Sub

    Protected Sub SetButtonText(ByVal button As System.Windows.Forms.Button, ByVal text As String, ByVal width As Integer)
        Me.SetCaption(button, text, "Microsoft Sans Serif", width)
    End Sub

    Protected Sub SetButtonSymbol(ByVal button As System.Windows.Forms.Button, ByVal symbol As Char, ByVal fontName As String)
        ' Uses the button's height as its width, so symbol buttons become square.
        Me.SetCaption(button, symbol, fontName, button.Height)
    End Sub

    ''' <summary>
    ''' A collapsed button grows back only if the row-count box would still keep its minimum after
    ''' giving up the difference. For example, with the box at 100, the button at 23, normal width
    ''' 75 and minimum 64, 100 + 23 - 75 = 48, so the button stays small.
    ''' </summary>
    Protected Function ButtonShouldGrow(ByVal button As System.Windows.Forms.Control, ByVal normalWidth As Integer) As Boolean
        If button.Width = normalWidth Then Return False

        Return Me.cTxtRowCount.Width + button.Width - normalWidth >= Me.myMinimumRowCountLabelWidth
    End Function

    ''' <summary>
    ''' Only a button at full width or wider is collapsed, and only while the row-count box is below
    ''' its minimum.
    ''' </summary>
    Protected Function ButtonMustShrink(ByVal button As System.Windows.Forms.Control, ByVal normalWidth As Integer) As Boolean
        If button.Width < normalWidth Then Return False

        Return Me.cTxtRowCount.Width < Me.myMinimumRowCountLabelWidth
    End Function

    Private newButtonWidth As Integer
    Private searchButtonWidth As Integer
    Private deleteButtonWidth As Integer

    Protected Sub InitResizeButtons()
        ' Captures the designed widths once, on the first resize. Zero marks them as not yet
        ' captured.
        If Me.newButtonWidth = 0 Then
            Me.newButtonWidth = Me.cBtnNew.Width
            Me.searchButtonWidth = Me.cBtnSearch.Width
            Me.deleteButtonWidth = Me.cBtnDelete.Width
        End If
    End Sub

    Protected Sub CheckGrowNew()
        If Me.ButtonShouldGrow(Me.cBtnNew, Me.newButtonWidth) Then
            Me.SetButtonText(Me.cBtnNew, "&Neu", Me.newButtonWidth)
        End If
    End Sub

    Protected Sub CheckGrowSearch()
        If Me.ButtonShouldGrow(Me.cBtnSearch, Me.searchButtonWidth) Then
            Me.SetButtonText(Me.cBtnSearch, "S&uchen...", Me.searchButtonWidth)
        End If
    End Sub

    Protected Sub CheckGrowDelete()
        If Me.ButtonShouldGrow(Me.cBtnDelete, Me.deleteButtonWidth) Then
            Me.SetButtonText(Me.cBtnDelete, "L&öschen", Me.deleteButtonWidth)
        End If
    End Sub

    Protected Sub CheckShrinkDelete()
        If Me.ButtonMustShrink(Me.cBtnDelete, Me.deleteButtonWidth) Then
            Me.SetButtonSymbol(Me.cBtnDelete, Chr(251), "Wingdings")
        End If
    End Sub

    Protected Sub CheckShrinkSearch()
        If Me.ButtonMustShrink(Me.cBtnSearch, Me.searchButtonWidth) Then
            Me.SetButtonSymbol(Me.cBtnSearch, "L"c, "Webdings")
        End If
    End Sub

    Protected Sub CheckShrinkNew()
        If Me.ButtonMustShrink(Me.cBtnNew, Me.newButtonWidth) Then
            Me.SetButtonSymbol(Me.cBtnNew, Chr(173), "Wingdings")
        End If
    End Sub


    ''' <summary>
    ''' Grows are tried for New, Search and Delete, then shrinks for Delete, Search and New. Each
    ''' check reads the row-count box width at the moment it runs, so under pressure Delete is the
    ''' first to become a symbol and New the last.
    ''' </summary>
    Protected Overridable Sub ResizeButtons()
        Me.InitResizeButtons()

        Me.CheckGrowNew()
        Me.CheckGrowSearch()
        Me.CheckGrowDelete()

        Me.CheckShrinkDelete()
        Me.CheckShrinkSearch()
        Me.CheckShrinkNew()
    End Sub


    Public Property RowCount() As Integer
        Get
            Return Me.myRowCount
        End Get
        Set(ByVal value As Integer)
            ' Negative counts throw; zero is allowed.
            If value < 0 Then Throw New ArgumentOutOfRangeException("RowCount")

            Me.myRowCount = value
            ' A row number past the new count resets to 0. For example, shrinking from 10 rows to
            ' 3 at index 5 gives index 0. With a count of 0, index 0 is out of range, so
            ' EnableButtons shows no current row.
            If Me.myRowNumber >= Me.myRowCount Then
                Me.myRowNumber = 0
            End If
            Me.EnableButtons()
        End Set
    End Property

    Public Property RowNumber() As Integer
        Get
            Return Me.myRowNumber
        End Get
        Set(ByVal value As Integer)
            ' Only -1 to RowCount-1 is accepted, so with 0 rows -1 is the only valid value.
            If value < -1 Or value >= Me.myRowCount Then
                Throw New ArgumentOutOfRangeException("RowNumber")
            End If

            ' Skips the refresh when the value is unchanged.
            If Me.myRowNumber <> value Then
                Me.myRowNumber = value
                Me.EnableButtons()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Validates the number against the new count and refreshes once. This allows combinations the
    ''' separate setters would reject in sequence, such as going from 0 rows to 5 rows at index 3.
    ''' </summary>
    Public Sub SetRowCountAndNumber(ByVal count As Integer, ByVal number As Integer)
        If count < 0 Then Throw New ArgumentOutOfRangeException("count")
        If number < -1 Or number >= count Then Throw New ArgumentOutOfRangeException("number")

        Me.myRowCount = count
        Me.myRowNumber = number
        Me.EnableButtons()
    End Sub

    Public Property EnableNew() As Boolean
        Get
            Return Me.myEnableNew
        End Get
        Set(ByVal value As Boolean)
            If value <> Me.myEnableNew Then
                Me.myEnableNew = value
                ' New and Find do not depend on the row position, so their buttons are set
                ' directly, unlike Delete.
                Me.cBtnNew.Enabled = Me.myEnableNew
            End If
        End Set
    End Property

    Public Property EnableFind() As Boolean
        Get
            Return Me.myEnableFind
        End Get
        Set(ByVal value As Boolean)
            If value <> Me.myEnableFind Then
                Me.myEnableFind = value
                Me.cBtnSearch.Enabled = Me.myEnableFind
            End If
        End Set
    End Property

    Public Property EnableDelete() As Boolean
        Get
            Return Me.myEnableDelete
        End Get
        Set(ByVal value As Boolean)
            If value <> Me.myEnableDelete Then
                Me.myEnableDelete = value
                ' Delete also depends on having a current row, so its button state goes through
                ' EnableButtons.
                Me.EnableButtons()
            End If
        End Set
    End Property

End Class
