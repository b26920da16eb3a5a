''' <summary>
''' Composite input control with up to three side buttons (search, clear, browse) that re-raises
''' each button click as its own event. Each button's visibility, enablement and glyph are kept in
''' private fields; the property setters write the field, push it to the button, then raise a
''' matching changed event. A button's effective enablement is the box's own Enabled combined with
''' the per-button flag, and for browse also BrowseIsPossible. LayoutControls stacks the visible
''' buttons against the right edge, horizontally or vertically, and narrows cPanel to the space left
''' over. It runs whenever button visibility, the direction setting or the box's own visibility
''' changes.
''' </summary>
Public Class ReferenceBox

    ''' <summary>
    ''' Chooses the text and font that the SearchSymbol setter puts on cSearch.
    ''' </summary>
    Public Enum SearchSymbolStyle
        Search = 0
        Open = 1
        Save = 2
    End Enum
    Public Enum BrowseSymbolStyle
        Follow = 0
        Mail
        Uri
        Phone
    End Enum
    ''' <summary>
    ''' Automatic lets LayoutControls pick horizontal or vertical on each pass, based on the box
    ''' height.
    ''' </summary>
    Public Enum ButtonDirectionStyle
        Automatic = 0
        Horizontal
        Vertical
    End Enum

#Region "Events"
    ''' <summary>
    ''' Shadows hides any inherited member of the same name; this event is raised from the cSearch
    ''' click handler.
    ''' </summary>
    Public Shadows Event SearchClicked(ByVal sender As Object, ByVal e As EventArgs)
    Protected Sub OnSearchClicked()
        RaiseEvent SearchClicked(Me, EventArgs.Empty)
    End Sub

    Public Shadows Event ClearClicked(ByVal sender As Object, ByVal e As EventArgs)
    Protected Sub OnClearClicked()
        RaiseEvent ClearClicked(Me, EventArgs.Empty)
    End Sub

    Public Shadows Event BrowseClicked(ByVal sender As Object, ByVal e As EventArgs)
    Protected Sub OnBrowseClicked()
        RaiseEvent BrowseClicked(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' These changed events are raised by their property setters on every assignment, even when the
    ''' value is unchanged.
    ''' </summary>
    Public Shadows Event SearchVisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
    Protected Sub OnSearchVisibleChanged()
        RaiseEvent SearchVisibleChanged(Me, EventArgs.Empty)
    End Sub
    Public Shadows Event SearchEnabledChanged(ByVal sender As Object, ByVal e As EventArgs)
    Protected Sub OnSearchEnabledChanged()
        RaiseEvent SearchEnabledChanged(Me, EventArgs.Empty)
    End Sub
    Public Shadows Event ClearVisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
    Protected Sub OnClearVisibleChanged()
        RaiseEvent ClearVisibleChanged(Me, EventArgs.Empty)
    End Sub
    Public Event ClearEnabledChanged(ByVal sender As Object, ByVal e As EventArgs)
    Protected Sub OnClearEnabledChanged()
        RaiseEvent ClearEnabledChanged(Me, EventArgs.Empty)
    End Sub
    Public Shadows Event BrowseVisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
    Protected Sub OnBrowseVisibleChanged()
        RaiseEvent BrowseVisibleChanged(Me, EventArgs.Empty)
    End Sub
    Public Shadows Event BrowseEnabledChanged(ByVal sender As Object, ByVal e As EventArgs)
    Protected Sub OnBrowseEnabledChanged()
        RaiseEvent BrowseEnabledChanged(Me, EventArgs.Empty)
    End Sub
    Public Shadows Event BrowseIsPossibleChanged(ByVal sender As Object, ByVal e As EventArgs)
    Protected Sub OnBrowseIsPossibleChanged()
        RaiseEvent BrowseIsPossibleChanged(Me, EventArgs.Empty)
    End Sub

    Public Event SearchSymbolChanged(ByVal sender As Object, ByVal e As EventArgs)
    Protected Sub OnSearchSymbolChanged()
        RaiseEvent SearchSymbolChanged(Me, EventArgs.Empty)
    End Sub
    Public Event BrowseSymbolChanged(ByVal sender As Object, ByVal e As EventArgs)
    Protected Sub OnBrowseSymbolChanged()
        RaiseEvent BrowseSymbolChanged(Me, EventArgs.Empty)
    End Sub
    Public Event ButtonDirectionChanged(ByVal sender As Object, ByVal e As EventArgs)
    Protected Sub OnButtonDirectionChanged()
        RaiseEvent ButtonDirectionChanged(Me, EventArgs.Empty)
    End Sub
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' The requested visibility is kept apart from the buttons, because a child's Visible reads
    ''' False while the box itself is hidden.
    ''' </summary>
    Private mySearchVisible As Boolean = True
    Private myClearVisible As Boolean = True
    Private myBrowseVisible As Boolean = True

    Private mySearchEnabled As Boolean = True
    Private myClearEnabled As Boolean = True
    Private myBrowseEnabled As Boolean = True

    ''' <summary>
    ''' Starts False, so the browse button stays disabled until a derived class sets
    ''' BrowseIsPossible.
    ''' </summary>
    Private myBrowseIsPossible As Boolean = False
    ''' <summary>
    ''' The symbol setters only touch the button when the value differs, so assigning these defaults
    ''' leaves the button's existing text and font in place.
    ''' </summary>
    Private mySearchSymbol As SearchSymbolStyle = SearchSymbolStyle.Search
    Private myBrowseSymbol As BrowseSymbolStyle = BrowseSymbolStyle.Follow
    Private myButtonDirection As ButtonDirectionStyle = ButtonDirectionStyle.Automatic

    Private Sub EnableSearch()
        cSearch.Enabled = (Me.Enabled And mySearchEnabled)
    End Sub
    Private Sub EnableClear()
        cClear.Enabled = (Me.Enabled And myClearEnabled)
    End Sub
    ''' <summary>
    ''' Browse needs three conditions: box enabled, BrowseEnabled, and BrowseIsPossible.
    ''' </summary>
    Private Sub EnableBrowse()
        cBrowse.Enabled = (Me.Enabled And myBrowseEnabled And myBrowseIsPossible)
    End Sub
    ''' <summary>
    ''' Moves maxX left by the button's width only if it is visible; a hidden button is parked at
    ''' the current maxX without using space.
    ''' </summary>
    Private Sub PositionHorizontal(ByVal btn As Button, ByRef maxX As Integer)
        If btn.Visible Then maxX -= btn.Width
        btn.Left = maxX
        btn.Top = 0
    End Sub
    ''' <summary>
    ''' Every button gets the current maxY as its top, but only a visible one advances maxY and sets
    ''' maxX to its own left edge; a hidden first button is left at the full width.
    ''' </summary>
    Private Sub PositionVertical(ByVal btn As Button, ByRef maxX As Integer, ByRef maxY As Integer)
        btn.Top = maxY
        If btn.Visible Then
            maxX = (Me.Width - btn.Width)
            maxY += btn.Height
        End If
        btn.Left = maxX
    End Sub

    ''' <summary>
    ''' Example, horizontal with width 200 and three visible 20-wide buttons: browse at 180, clear
    ''' at 160, search at 140, and cPanel becomes 140 wide. Vertical with 20x20 buttons: tops at 0,
    ''' 20 and 40, all at left 180, and cPanel becomes 180 wide.
    ''' </summary>
    Private Sub LayoutControls()
        Dim MyDirection As ButtonDirectionStyle
        Dim maxX, maxY As Integer

        ' Adds up the heights of the visible buttons. If the box is shorter than that stack, the
        ' buttons go side by side. For example, a height of 22 against three 20-high buttons (60)
        ' gives Horizontal.
        If (myButtonDirection = ButtonDirectionStyle.Automatic) Then
            maxY = 0
            If cSearch.Visible Then maxY = maxY + cSearch.Height
            If cClear.Visible Then maxY = maxY + cClear.Height
            If cBrowse.Visible Then maxY = maxY + cBrowse.Height
            If (Me.Height < maxY) Then
                MyDirection = ButtonDirectionStyle.Horizontal
            Else
                MyDirection = ButtonDirectionStyle.Vertical
            End If
        Else
            MyDirection = myButtonDirection
        End If
        ' The horizontal and vertical paths both start from the right edge at the top.
        maxX = Me.Width
        maxY = 0

        Select Case MyDirection
            Case ButtonDirectionStyle.Horizontal
                PositionHorizontal(cBrowse, maxX)
                PositionHorizontal(cClear, maxX)
                PositionHorizontal(cSearch, maxX)
            Case ButtonDirectionStyle.Vertical
                PositionVertical(cSearch, maxX, maxY)
                PositionVertical(cClear, maxX, maxY)
                PositionVertical(cBrowse, maxX, maxY)
        End Select
        ' In vertical mode maxX comes from the last visible button, not the widest one. If no
        ' button is visible, cPanel takes the full width.
        cPanel.Width = maxX
    End Sub

#End Region

    ''' <summary>
    ''' Protected, so derived classes can recompute all three buttons after changing state that
    ''' feeds them.
    ''' </summary>
    Protected Sub EnableButtons()
        EnableSearch()
        EnableClear()
        EnableBrowse()
    End Sub

    ''' <summary>
    ''' The box's visibility changes what the buttons' Visible reports, so layout is recomputed with
    ''' their real visibility once the box is shown.
    ''' </summary>
    Private Sub ReferenceBox_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        EnableButtons()
        LayoutControls()
    End Sub
    ''' <summary>
    ''' Me.Enabled is part of each button's formula, so all three are recomputed.
    ''' </summary>
    Private Sub ReferenceBox_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.EnabledChanged
        EnableButtons()
    End Sub

    Private Sub cSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cSearch.Click
        OnSearchClicked()
    End Sub
    Private Sub cClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cClear.Click
        OnClearClicked()
    End Sub
    Private Sub cBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cBrowse.Click
        OnBrowseClicked()
    End Sub

    Public Property SearchVisible() As Boolean
        Get
            Return mySearchVisible
        End Get
        Set(ByVal value As Boolean)
            ' Checks the button as well as the field, so a button whose Visible reads False only
            ' because the box is hidden still gets the value pushed and a new layout.
            If ((value <> cSearch.Visible) Or (value <> mySearchVisible)) Then
                cSearch.Visible = value
                mySearchVisible = value
                LayoutControls()
            End If
            OnSearchVisibleChanged()
        End Set
    End Property
    Public Property SearchEnabled() As Boolean
        Get
            Return mySearchEnabled
        End Get
        Set(ByVal value As Boolean)
            ' Only the field is compared here; EnableSearch then folds in the box's own Enabled.
            If (value <> mySearchEnabled) Then
                mySearchEnabled = value
                EnableSearch()
            End If
            OnSearchEnabledChanged()
        End Set
    End Property

    Public Property ClearVisible() As Boolean
        Get
            Return myClearVisible
        End Get
        Set(ByVal value As Boolean)
            If ((value <> cClear.Visible) Or (value <> myClearVisible)) Then
                cClear.Visible = value
                myClearVisible = value
                LayoutControls()
            End If
            OnClearVisibleChanged()
        End Set
    End Property
    ''' <summary>
    ''' Overridable, unlike the other flags, so a derived class can replace how ClearEnabled is read
    ''' and written.
    ''' </summary>
    Public Overridable Property ClearEnabled() As Boolean
        Get
            Return myClearEnabled
        End Get
        Set(ByVal value As Boolean)
            If (value <> myClearEnabled) Then
                myClearEnabled = value
                EnableClear()
            End If
            OnClearEnabledChanged()
        End Set
    End Property

    Public Property BrowseVisible() As Boolean
        Get
            Return myBrowseVisible
        End Get
        Set(ByVal value As Boolean)
            If ((value <> cBrowse.Visible) Or (value <> myBrowseVisible)) Then
                cBrowse.Visible = value
                myBrowseVisible = value
                LayoutControls()
            End If
            OnBrowseVisibleChanged()
        End Set
    End Property
    Public Property BrowseEnabled() As Boolean
        Get
            Return myBrowseEnabled
        End Get
        Set(ByVal value As Boolean)
            If (value <> myBrowseEnabled) Then
                myBrowseEnabled = value
                EnableBrowse()
            End If
            OnBrowseEnabledChanged()
        End Set
    End Property
    ''' <summary>
    ''' Protected: only a derived class decides whether browsing is possible, for example from the
    ''' current content.
    ''' </summary>
    Protected Property BrowseIsPossible() As Boolean
        Get
            Return myBrowseIsPossible
        End Get
        Set(ByVal value As Boolean)
            If (value <> myBrowseIsPossible) Then
                myBrowseIsPossible = value
                EnableBrowse()
            End If
            OnBrowseIsPossibleChanged()
        End Set
    End Property

    Public Property SearchSymbol() As SearchSymbolStyle
        Get
            Return mySearchSymbol
        End Get
        Set(ByVal value As SearchSymbolStyle)
            If (value <> mySearchSymbol) Then
                ' Each style sets a glyph character together with a symbol font at a fitting size.
                ' A value outside the enum changes nothing on the button but is still stored.
                Select Case value
                    Case SearchSymbolStyle.Search
                        cSearch.Text = "L"
                        cSearch.Font = New Font("Webdings", 10.0F)
                    Case SearchSymbolStyle.Open
                        cSearch.Text = "1"
                        cSearch.Font = New Font("Wingdings", 9.0F)
                    Case SearchSymbolStyle.Save
                        cSearch.Text = "<"
                        cSearch.Font = New Font("Wingdings", 10.0F)
                End Select
                mySearchSymbol = value
            End If
            OnSearchSymbolChanged()
        End Set
    End Property
    Public Property BrowseSymbol() As BrowseSymbolStyle
        Get
            Return myBrowseSymbol
        End Get
        Set(ByVal value As BrowseSymbolStyle)
            If (value <> myBrowseSymbol) Then
                Select Case value
                    Case BrowseSymbolStyle.Follow
                        cBrowse.Text = "..."
                        ' Follow goes back to a regular text font with an ellipsis; the other
                        ' styles use symbol fonts.
                        cBrowse.Font = New Font("Microsoft Sans Serif", 7.8F)
                    Case BrowseSymbolStyle.Mail
                        cBrowse.Text = "+"
                        cBrowse.Font = New Font("Wingdings", 9.0F)
                    Case BrowseSymbolStyle.Uri
                        cBrowse.Text = "ü"
                        cBrowse.Font = New Font("Webdings", 8.0F)
                    Case BrowseSymbolStyle.Phone
                        cBrowse.Text = "Å"
                        cBrowse.Font = New Font("Webdings", 11.0F)
                End Select
                myBrowseSymbol = value
            End If
            OnBrowseSymbolChanged()
        End Set
    End Property

    Public Property ButtonDirection() As ButtonDirectionStyle
        Get
            Return myButtonDirection
        End Get
        Set(ByVal value As ButtonDirectionStyle)
            ' A new direction only changes layout, so LayoutControls runs and enablement is left
            ' alone.
            If (value <> myButtonDirection) Then
                myButtonDirection = value
                LayoutControls()
            End If
            OnButtonDirectionChanged()
        End Set
    End Property

    ''' <summary>
    ''' Returns the result of Focus on cPanel's first child. That is False if the child cannot take
    ''' focus, and cPanel must have at least one child or the indexer throws.
    ''' </summary>
    Protected Function FocusDefaultSubControl() As Boolean
        Return cPanel.Controls(0).Focus()
    End Function

End Class
