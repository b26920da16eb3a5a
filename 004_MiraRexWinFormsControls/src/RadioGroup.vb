''' <summary>A panel containing radio buttons</summary>
Partial Public Class RadioGroup
  Implements IFullySelectableControl


#Region " Events "


  ''' <summary>Is raised, when a new RadioButton is checked.</summary>
  Public Event SelectedIndexChanged As EventHandler


  ''' <summary>Raises the SelectedIndexChanged event.</summary>
  Protected Sub OnSelectedIndexChanged()
    RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
  End Sub


  ''' <summary>Tritt ein, wenn sich der mit SelectedIndex gelieferte Index ändert.</summary>
  Public Event SelectedDBIndexChanged As EventHandler


  ''' <summary>Raises the SelectedDBIndexChanged event.</summary>
  Protected Sub OnSelectedDBIndexChanged()
    RaiseEvent SelectedDBIndexChanged(Me, EventArgs.Empty)
  End Sub


#End Region

#Region " Properties "


#Region " Declarations "


  ''' <summary>True, if the entries should be layouted verticaly. Otherwise, the entries are laoyted horizontaly.</summary>
  Private myVerticalLayout As Boolean


  ''' <summary>If true, the entries are wrapped to their content.</summary>
  Private myAutosizeEntries As Boolean


  ''' <summary>If true, the entries are layouted as buttons, otherwise they are layouted as usual radio buttons.</summary>
  Private myUseButtons As Boolean


  ''' <summary>If the linked database field is NULL, this property contains the value to which SelectedIndex is set automaticaly if the control looses the focus. The value -1 means, no value is set. You can set this value to >= 0 to use it.</summary>
  Private myDBNullIndex As Integer = -1


  ''' <summary>The currently selected index. Required to detect changes.</summary>
  Private myLastIndex As Integer


  ''' <summary>Table layout panel which contains the radio buttons.</summary>
  Private myTableLayoutPanel As Windows.Forms.TableLayoutPanel


  ''' <summary>Tool tip for the radio buttons.</summary>
  Private myTooltip As Windows.Forms.ToolTip


  ''' <summary>Margin of the radio buttons.</summary>
  Private myMargin As Integer = 5 'always scale when used


#End Region

#Region " DBNullIndex "


  ''' <summary>If the linked database field is NULL, this property contains the index to which SelectedIndex is set automaticaly if the control looses the focus. The value -1 means, no value is set. You can set this value to >= 0 to use it.</summary>
  Public Property DBNullIndex() As Integer
    Get
      Return myDBNullIndex
    End Get
    Set(ByVal value As Integer)
      ' The upper bound is the number of entries already added, so set this after the AddEntry
      ' calls. Before StartLayout the panel does not exist and this line throws.
      If value < -1 Or value >= myTableLayoutPanel.Controls.Count Then
        Throw New ArgumentOutOfRangeException("DBNullIndex muss zwischen -1 und der Anzahl von RadioButtons - 1 liegen.")
      End If

      myDBNullIndex = value
    End Set
  End Property


#End Region

#Region " SelectedIndex, SelectedDBIndex "


  ''' <summary>There is no real property SelectedIndex (and hardly can be, due to the structure of FullSelectableGroupBox). This is a dynamical property which checks all radio buttons for the value. Be aware that changes to the content of the contained radio buttons do not affect SelectedIndex. If you want to check a radio button by changing SelectedIndex, SelectedIndexChanged is raised, but the Checked event is not raised.</summary>
  Public Property SelectedIndex() As Integer
    Get
      Dim MyRadioButton As Windows.Forms.RadioButton

      ' Every control in the panel is a RadioButton, because only AddEntry adds to it. The result
      ' is the checked button's TabIndex, which is its zero-based position.
      For Each MyRadioButton In myTableLayoutPanel.Controls
        If MyRadioButton.Checked Then
          Return MyRadioButton.TabIndex
        End If
      Next MyRadioButton

      Return -1
    End Get
    Set(ByVal value As Integer)
      Dim MyRadioButton As Windows.Forms.RadioButton

      ' -1 is allowed and means no button is checked.
      If value < -1 Or value >= myTableLayoutPanel.Controls.Count Then
        Throw New ArgumentOutOfRangeException("SelectedIndex muss zwischen -1 und der Anzahl von RadioButtons - 1 liegen.")
      End If

      ' Nothing is raised when the index stays the same.
      If value <> SelectedIndex Then
        For Each MyRadioButton In myTableLayoutPanel.Controls
          ' With value -1 every button ends up unchecked. The events below run only after all
          ' buttons are updated, so handlers read the new SelectedIndex.
          MyRadioButton.Checked = value = MyRadioButton.TabIndex
        Next MyRadioButton

        myLastIndex = value
        OnSelectedIndexChanged()
        OnSelectedDBIndexChanged()
      End If
    End Set
  End Property


  ''' <summary>There is no real property SelectedDBIndex (and hardly can be, due to the structure of FullSelectableGroupBox). This is a dynamical property which checks all radio buttons for the value.</summary>
  Public Property SelectedDBIndex() As Object
    Get
      Dim CurrentIndex As Integer = SelectedIndex

      ' With DBNullIndex = 2, selecting the third entry yields DBNull, just like having no
      ' selection. With DBNullIndex = -1, only having no selection yields DBNull.
      If (CurrentIndex < 0 Or CurrentIndex = myDBNullIndex) Then
        Return DBNull.Value
      Else
        Return CurrentIndex
      End If
    End Get
    Set(ByVal value As Object)
      If Convert.IsDBNull(value) Then
        ' With DBNullIndex = -1 this clears the selection.
        SelectedIndex = myDBNullIndex
      Else
        ' A non-numeric value throws here. An index outside the entries throws in the
        ' SelectedIndex setter.
        SelectedIndex = Convert.ToInt32(value)
      End If
    End Set
  End Property


#End Region

#End Region

#Region " Methods "


  ''' <summary>Initializes the TableLayoutPanel in which all radio buttons are placed later.</summary>
  ''' <param name="verticalLayout">True, if the entries should be layouted verticaly. Otherwise, the entries are laoyted horizontaly.</param>
  ''' <param name="autosizeEntries">True, if the entries should be wrapped to its content. Otherwise, they are wrapped to the remaining width/height of the group.</param>
  ''' <param name="useButtons">If true, the entries are layouted as buttons, otherwise they are layouted as usual radio buttons.</param>
  ''' <exception cref="InvalidOperationException">StartLayout must not be called twice.</exception>
  Public Overloads Sub StartLayout(ByVal verticalLayout As Boolean, ByVal autosizeEntries As Boolean, ByVal useButtons As Boolean)
    If myTableLayoutPanel Is Nothing Then
      myVerticalLayout = verticalLayout
      myAutosizeEntries = autosizeEntries
      myUseButtons = useButtons

      ' The field starts unscaled, and this branch runs once, so the margin is scaled only once.
      ' Example: a factor of 1.5 turns 5 into 7.5, which CInt rounds to 8.
      myMargin = CInt(myMargin * StandardForms.VisualStyleForm.FormScalingFactor)

      myTableLayoutPanel = New Windows.Forms.TableLayoutPanel

      ' This button is created only to read the default radio-button height, and it is disposed
      ' right away.
      Using RadioButton As New Windows.Forms.RadioButton

        ' The panel starts one default button height down, or half a height for vertical button
        ' layouts. The offset is scaled afterwards.
        If myVerticalLayout And myUseButtons Then
          myTableLayoutPanel.Top = RadioButton.Height \ 2
        Else
          myTableLayoutPanel.Top = RadioButton.Height
        End If
        myTableLayoutPanel.Top = CInt(myTableLayoutPanel.Top * StandardForms.VisualStyleForm.FormScalingFactor)

      End Using

      myTableLayoutPanel.Left = myMargin

      Controls.Add(myTableLayoutPanel)
    Else
      Throw New InvalidOperationException("StartLayout must be called only once.")
    End If
  End Sub


  ''' <summary>Adds a radio button.</summary>
  ''' <param name="name">Name of the RadioButton.</param>
  ''' <param name="text">Text of the RadioButton.</param>
  ''' <param name="description">ToolTip of the RadioButton.</param>
  ''' <param name="image">Icon of the RadioButton.</param>
  ''' <exception cref="InvalidOperationException">StartLayout must be called once before AddEntry is called.</exception>
  <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
  Public Function AddEntry(ByVal name As String, ByVal text As String, ByVal description As String, ByVal image As Drawing.Image) As Windows.Forms.RadioButton
    Dim RadioButton As Windows.Forms.RadioButton

    If myTableLayoutPanel Is Nothing Then Throw New InvalidOperationException("StartLayout must be called before AddEntry.")

    RadioButton = New Windows.Forms.RadioButton

    With RadioButton
      .Name = name
      .Text = text
      ' The TabIndex is the count before adding, so entries are numbered 0, 1, 2 in call order.
      ' SelectedIndex and SelectedDBIndex rely on this numbering.
      .TabIndex = myTableLayoutPanel.Controls.Count
      .TabStop = True

      If myUseButtons Then
        .Appearance = Windows.Forms.Appearance.Button
        ' This fixed height is not scaled.
        .Height = 28
        .TextAlign = Drawing.ContentAlignment.MiddleCenter
      End If
      .AutoSize = myAutosizeEntries
      ' The button is added before SetRow and SetColumn, so Count - 1 is this entry's own
      ' position.
      myTableLayoutPanel.Controls.Add(RadioButton)

      If myVerticalLayout Then
        myTableLayoutPanel.SetRow(RadioButton, myTableLayoutPanel.Controls.Count - 1)
        myTableLayoutPanel.SetColumn(RadioButton, 0)
      Else
        myTableLayoutPanel.SetRow(RadioButton, 0)
        myTableLayoutPanel.SetColumn(RadioButton, myTableLayoutPanel.Controls.Count - 1)
      End If

      If Not myAutosizeEntries Then RadioButton.Dock = Windows.Forms.DockStyle.Fill

      If myUseButtons Then
        RadioButton.Margin = New Windows.Forms.Padding(0)
      Else
        ' The vertical margin is a third of the horizontal one. Example: 8 \ 3 = 2.
        RadioButton.Margin = New Windows.Forms.Padding(myMargin, myMargin \ 3, myMargin, myMargin \ 3)
      End If

      If image IsNot Nothing Then
        RadioButton.Image = image
        RadioButton.TextImageRelation = Windows.Forms.TextImageRelation.ImageBeforeText
        RadioButton.ImageAlign = Drawing.ContentAlignment.MiddleLeft
        RadioButton.TextAlign = Drawing.ContentAlignment.MiddleLeft
      End If

      .Anchor = Windows.Forms.AnchorStyles.Left Or Windows.Forms.AnchorStyles.Top Or Windows.Forms.AnchorStyles.Right
      ' The handler is wired to Click rather than CheckedChanged, so setting SelectedIndex in code
      ' does not pass through RadioClickEventHandler.
      AddHandler .Click, AddressOf RadioClickEventHandler

      If Not String.IsNullOrEmpty(description) Then
        ' The tooltip is created only when a first description exists. Adding it to components
        ' lets Dispose release it.
        If myTooltip Is Nothing Then
          myTooltip = New Windows.Forms.ToolTip()
          components.Add(myTooltip)
        End If

        myTooltip.SetToolTip(RadioButton, description)
      End If
    End With

    Return RadioButton
  End Function


  ''' <summary>adjusts the properties of the container according to the layout properties.</summary>
  ''' <exception cref="InvalidOperationException">StartLayout must be called before AddEntry.</exception>
  Public Sub FinishLayout()
    ' Call this once, after the last AddEntry.
    If myTableLayoutPanel Is Nothing Then Throw New InvalidOperationException("StartLayout must be called before AddEntry.")

    If myVerticalLayout Then
      'One column, variable rows.
      myTableLayoutPanel.RowCount = myTableLayoutPanel.Controls.Count
      myTableLayoutPanel.ColumnCount = 1

      myTableLayoutPanel.ColumnStyles.Add(New Windows.Forms.ColumnStyle(Windows.Forms.SizeType.Percent, 100))
    Else
      'One row, variable columns. The column width depends on AutosizeEntries.
      myTableLayoutPanel.RowCount = 1
      myTableLayoutPanel.ColumnCount = myTableLayoutPanel.Controls.Count

      For i As Integer = 1 To myTableLayoutPanel.Controls.Count
        If myAutosizeEntries Then
          myTableLayoutPanel.ColumnStyles.Add(New Windows.Forms.ColumnStyle(Windows.Forms.SizeType.AutoSize))
        Else
          ' The columns share the width equally. Example: 4 entries give 25 percent each.
          myTableLayoutPanel.ColumnStyles.Add(New Windows.Forms.ColumnStyle(Windows.Forms.SizeType.Percent, 100.0F / myTableLayoutPanel.Controls.Count))
        End If
      Next i
    End If

    ' Each row gets an AutoSize style.
    For i As Integer = 1 To myTableLayoutPanel.RowCount
      myTableLayoutPanel.RowStyles.Add(New Windows.Forms.RowStyle(Windows.Forms.SizeType.AutoSize))
    Next i

    If myAutosizeEntries Then
      myTableLayoutPanel.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
      myTableLayoutPanel.AutoSize = True
      myTableLayoutPanel.PerformLayout()

      ' The group box autosizes once to lay out its content. AutoSize is then switched off and the
      ' height is fixed to the panel's bottom plus the margin.
      AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
      AutoSize = True
      PerformLayout()
      AutoSize = False
      Height = myTableLayoutPanel.Bottom + myMargin
    Else
      myTableLayoutPanel.AutoSize = True
      myTableLayoutPanel.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
      myTableLayoutPanel.PerformLayout()
      myTableLayoutPanel.AutoSize = False
      ' This branch needs at least one entry, because Controls(Count - 1) throws when the panel is
      ' empty. The size is taken from the last entry's edges times the scaling factor.
      myTableLayoutPanel.Width = CInt(myTableLayoutPanel.Controls(myTableLayoutPanel.Controls.Count - 1).Right * StandardForms.VisualStyleForm.FormScalingFactor)
      myTableLayoutPanel.Height = CInt(myTableLayoutPanel.Controls(myTableLayoutPanel.Controls.Count - 1).Bottom * StandardForms.VisualStyleForm.FormScalingFactor)
      Height = myTableLayoutPanel.Bottom + myMargin
      ' After the height is fixed, the panel is stretched to the group width minus both margins.
      ' It is anchored so it follows later resizes.
      myTableLayoutPanel.Width = Width - 2 * myMargin
      myTableLayoutPanel.Anchor = Windows.Forms.AnchorStyles.Left Or Windows.Forms.AnchorStyles.Top Or Windows.Forms.AnchorStyles.Right

    End If
  End Sub


#End Region

#Region " Radio clicked "


  ''' <summary>Detects if not explicit (not clickedon a Radiobutton) values changed and thus raises the change events.</summary>
  Private Sub RadioGroup_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Enter
    ' The index is recorded on entering, so that a click can be compared against it.
    myLastIndex = SelectedIndex
  End Sub


  ''' <summary>Called when a radio button is clicked.</summary>
  Private Sub RadioClickEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Dim NewIndex As Integer = SelectedIndex
    Dim dataBinding As Binding

    ' Clicking the already checked button raises nothing and writes nothing.
    If NewIndex = myLastIndex Then Exit Sub

    ' myLastIndex is updated before the events, so a repeated click inside a handler is ignored.
    myLastIndex = NewIndex
    RaiseChangeEvents()

    ' The bindings are pushed to the data source at once, instead of waiting for validation.
    For Each dataBinding In DataBindings
      dataBinding.WriteValue()
    Next dataBinding
  End Sub


#End Region

#Region " Constructor "


  ''' <summary>Creates a new RadioGroup.</summary>
  Public Sub New()
    InitializeComponent()
  End Sub


#End Region

#Region " IFullySelectableControl Not client-defined "


  ''' <summary>Raises the change events depending on the current state of the control.</summary>
  ''' <remarks>Call this method from derived classes</remarks>
  <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate")>
  Protected Overridable Sub RaiseChangeEvents()
    OnSelectedIndexChanged()
    OnSelectedDBIndexChanged()
  End Sub


  ''' <summary>Selects the full content of the control.</summary>
  Public Sub SelectFullContent() Implements IFullySelectableControl.SelectFullContent
    Dim MyRadioButton As Windows.Forms.RadioButton

    ' If no button is checked, focus stays where it is.
    For Each MyRadioButton In myTableLayoutPanel.Controls
      If MyRadioButton.Checked Then
        MyRadioButton.Focus()
        Exit For
      End If
    Next MyRadioButton
  End Sub


#End Region

End Class
