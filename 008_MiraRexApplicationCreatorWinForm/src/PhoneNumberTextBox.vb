' A phone number reference box that hands its value, field, edit lock and maximum length to an
' inner CDataTextBox. It passes that box's three change events on to its own listeners, and it
' updates the clear and browse buttons each time one of them fires. The browse button places a
' call. It checks the stored text against the field, parses it into a PhoneNumber and dials it
' using the application's name and dial strategy. The clear button sets the value to DBNull and
' selects the box's content again.
Imports MiraRex.ApplicationCreator.WinForms.DataControls
Imports MiraRex.WinForms.Controls
Imports MiraRex.WinForms.Tools
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.Utilities

Public Class PhoneNumberTextBox

  Inherits MiraRex.WinForms.Controls.ReferenceBox
  Implements IDataControl, IFullySelectableControl

  Public Event ContentChanged As EventHandler Implements IDataControl.ContentChanged
  Public Event DatabaseValueChanged As EventHandler Implements IDataControl.DatabaseValueChanged
  Public Event NoEditChanged As EventHandler Implements IDataControl.NoEditChanged

  Public Sub New()
    MyBase.New()
    ' Dieser Aufruf ist für den Designer erforderlich.
    InitializeComponent()

  End Sub

  Protected Sub OnContentChanged()
    RaiseEvent ContentChanged(Me, EventArgs.Empty)
  End Sub

  Protected Sub OnDatabaseValueChanged()
    RaiseEvent DatabaseValueChanged(Me, EventArgs.Empty)
  End Sub

  Protected Sub OnNoEditChanged()
    RaiseEvent NoEditChanged(Me, EventArgs.Empty)
  End Sub

  ''' <summary>
  ''' Without a field, the clear button is shown whenever editing is allowed. With a field, it is
  ''' shown only for nullable fields and enabled only when editing is also allowed. Browse (dialing)
  ''' is possible only when a non-null value and a field are both present, while the browse button
  ''' itself is always left enabled.
  ''' </summary>
  Private Sub EnableControls()

    If Me.CDataTextBox.Field Is Nothing Then
      Me.ClearVisible = Not Me.CDataTextBox.NoEdit
    Else
      Me.ClearVisible = Me.CDataTextBox.Field.IsNullable
      Me.ClearEnabled = Me.CDataTextBox.Field.IsNullable And Not Me.CDataTextBox.NoEdit
    End If
    Me.BrowseIsPossible = Not (Convert.IsDBNull(Me.DatabaseValue) Or Me.Field Is Nothing)
    Me.BrowseEnabled = True

  End Sub

  ''' <summary>
  ''' Only a non-null value starts a call. An empty message from the field's validation means the
  ''' text is valid. A non-empty message is shown in an error box, and focus goes back to the text
  ''' box so the user can correct the number.
  ''' </summary>
  Private Sub PhoneNumberTextBox_BrowseClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.BrowseClicked
    If Not Convert.IsDBNull(Me.DatabaseValue) Then
      Dim phoneNumberString As String = CStr(Me.DatabaseValue)
      Dim message As String = Me.CDataTextBox.Field.GetValueErrorMessage(phoneNumberString)
      If message.Length = 0 Then
        Dim number As PhoneNumber = PhoneNumber.Parse(phoneNumberString)
        ' A number that parses but has no dialable digits is ignored without any message.
        If number.DialableNumber.Length > 0 Then
          Try
            ' The wait cursor is reset in Finally, so it is cleared even when MakeCall throws.
            Me.ParentForm.UseWaitCursor = True
            number.MakeCall(DefaultObjects.ApplicationDescription.Name, Nothing, _
             Nothing, DefaultObjects.ApplicationDescription.PhoneNumberDialStrategy)
          Finally
            Me.ParentForm.UseWaitCursor = False
          End Try
        End If
      Else
        MessageBox.Show(Me, message, "Anruf", _
         MessageBoxButtons.OK, MessageBoxIcon.Error)
        Me.CDataTextBox.Focus()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Clearing writes DBNull to the inner box, then focuses it and selects its whole content, so the
  ''' next typing replaces it.
  ''' </summary>
  Private Sub PhoneNumberTextBox_ClearClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ClearClicked
    Me.CDataTextBox.DatabaseValue = DBNull.Value
    Me.SelectFullContent()
  End Sub

  ''' <summary>
  ''' The three inner-box handlers share one order: first update the button state, then raise the
  ''' same event from this control. Listeners therefore see buttons that already match the new
  ''' state.
  ''' </summary>
  Private Sub CDataTextBox_ContentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CDataTextBox.ContentChanged

    Me.EnableControls()
    Me.OnContentChanged()

  End Sub

  Private Sub CDataTextBox_DatabaseValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CDataTextBox.DatabaseValueChanged

    Me.EnableControls()
    Me.OnDatabaseValueChanged()

  End Sub

  Private Sub CDataTextBox_NoEditChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CDataTextBox.NoEditChanged

    Me.EnableControls()
    Me.OnNoEditChanged()

  End Sub

  Public Property DatabaseValue() As Object Implements IDataControl.DatabaseValue
    Get
      Return Me.CDataTextBox.DatabaseValue
    End Get
    Set(ByVal value As Object)
      Me.CDataTextBox.DatabaseValue = value
    End Set
  End Property

  Public Property Field() As Field Implements IDataControl.Field
    Get
      Return Me.CDataTextBox.Field
    End Get
    Set(ByVal value As Field)
      ' Only Nothing or a PhoneNumberField is accepted, since the browse handler relies on the
      ' field's validation message; any other field type throws ArgumentException. EnableControls
      ' runs afterwards because the clear and browse state depend on the field.
      If value Is Nothing OrElse TypeOf value Is PhoneNumberField Then
        Me.CDataTextBox.Field = value
        Me.EnableControls()
      Else
        Throw New ArgumentException("Field must be a PhoneNumberField.", "Field")
      End If
    End Set
  End Property

  Public Property NoEdit() As Boolean Implements IDataControl.NoEdit
    Get
      Return Me.CDataTextBox.NoEdit
    End Get
    Set(ByVal value As Boolean)
      Me.CDataTextBox.NoEdit = value
    End Set
  End Property

  Public Property MaxLength() As Integer
    Get
      Return Me.CDataTextBox.MaxLength
    End Get
    Set(ByVal value As Integer)
      Me.CDataTextBox.MaxLength = value
    End Set
  End Property

  ''' <summary>
  ''' Focus is set before selecting, so the selection is made in the focused box.
  ''' </summary>
  Public Sub SelectFullContent() Implements IFullySelectableControl.SelectFullContent
    Me.CDataTextBox.Focus()
    Me.CDataTextBox.SelectFullContent()
  End Sub

End Class
