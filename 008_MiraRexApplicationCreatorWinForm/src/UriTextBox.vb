' Composite control that edits a URI value through an inner data text box, CDataTextBox, and adds
' the clear and browse buttons of its base class. DatabaseValue, Field, NoEdit and MaxLength pass
' straight through to the inner box. Its ContentChanged, DatabaseValueChanged and NoEditChanged
' events are raised again from this control after EnableControls updates the button state.
' Browsing checks the value with the UriField, asks the user to confirm the security risk, and
' opens it with Process.Start.
Imports MiraRex.WinForms.Controls
Imports MiraRex.ApplicationCreator.FieldTypes

Public Class UriTextBox
	Implements IDataControl, IFullySelectableControl

	Public Sub New()

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

	End Sub

#Region "IDataControl Member"

  ''' <summary>
  ''' With no field, the clear button is shown whenever editing is allowed. With a field, it is
  ''' shown only for a nullable field and enabled only if editing is also allowed. Browsing needs
  ''' both a field and a non-null value, so a DBNull value turns browsing off.
  ''' </summary>
  Private Sub EnableControls()
    If CDataTextBox.Field Is Nothing Then
      Me.ClearVisible = Not CDataTextBox.NoEdit
    Else
      Me.ClearVisible = CDataTextBox.Field.IsNullable
      Me.ClearEnabled = CDataTextBox.Field.IsNullable And Not CDataTextBox.NoEdit
    End If
    Me.BrowseIsPossible = Not (Convert.IsDBNull(Me.DatabaseValue) Or (Me.Field Is Nothing))
    Me.BrowseEnabled = True
  End Sub


  Public Event ContentChanged As EventHandler Implements IDataControl.ContentChanged
  Protected Sub OnContentChanged()
    RaiseEvent ContentChanged(Me, EventArgs.Empty)
  End Sub

  Public Event DatabaseValueChanged As EventHandler Implements IDataControl.DatabaseValueChanged
  Protected Sub OnDatabaseValueChanged()
    RaiseEvent DatabaseValueChanged(Me, EventArgs.Empty)
  End Sub

  Public Event NoEditChanged As EventHandler Implements IDataControl.NoEditChanged
  Protected Sub OnNoEditChanged()
    RaiseEvent NoEditChanged(Me, EventArgs.Empty)
  End Sub

  Private Sub UriTextBox_BrowseClicked(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.BrowseClicked
	  If Not Convert.IsDBNull(DatabaseValue) Then
		  ' An empty message means the value is valid; any other text is shown as an error and
		  ' focus goes back to the text box.
		  Dim eErrorMessage As String = CType(CDataTextBox.Field, UriField).GetValueErrorMessage(DatabaseValue)
		  If eErrorMessage.Length = 0 Then
			  If (MessageBox.Show(Me, "Der Aufruf externer Inhalte könnte ein Sicherheitsrisiko darstellen. Möchten Sie fortfahren?", Field.FriendlyName & " aufrufen", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.OK) Then
				  Try
					  ParentForm.UseWaitCursor = True
					  Process.Start(DirectCast(DatabaseValue, String))
				  Finally
					  ParentForm.UseWaitCursor = False
				  End Try
			  End If
		  Else
			  MessageBox.Show(Me, eErrorMessage, ParentForm.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
			  CDataTextBox.Focus()
		  End If
	  End If
  End Sub

  Private Sub EMailTextBox_ClearClicked(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ClearClicked
	  CDataTextBox.DatabaseValue = DBNull.Value
	  SelectFullContent()
  End Sub

  Private Sub CDataTextBox_ContentChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CDataTextBox.ContentChanged
    EnableControls()
    OnContentChanged()
  End Sub

  Private Sub CDataTextBox_DatabaseValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CDataTextBox.DatabaseValueChanged
    EnableControls()
    OnDatabaseValueChanged()
  End Sub

  Private Sub CDataTextBox_NoEditChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CDataTextBox.NoEditChanged
    EnableControls()
    OnNoEditChanged()
  End Sub
#End Region

#Region "IDataControl implementation"
  Public Property DatabaseValue() As Object Implements IDataControl.DatabaseValue
    Get
      Return CDataTextBox.DatabaseValue
    End Get
    Set(ByVal Value As Object)
      CDataTextBox.DatabaseValue = Value
    End Set
  End Property

  Public Property Field() As Field Implements IDataControl.Field
    Get
      Return CDataTextBox.Field
    End Get
    Set(ByVal Value As Field)
	' Only a UriField or Nothing is accepted, since browsing casts the field to UriField.
	If Value Is Nothing OrElse TypeOf Value Is UriField Then
      CDataTextBox.Field = Value
      EnableControls()
	Else
		 Throw New ArgumentException("Field must be an UriField.", "Field")
	End If
    End Set
  End Property

  Public Property NoEdit() As Boolean Implements IDataControl.NoEdit
    Get
      Return CDataTextBox.NoEdit
    End Get
    Set(ByVal Value As Boolean)
      CDataTextBox.NoEdit = Value
    End Set
  End Property
#End Region

  Public Property MaxLength() As Integer
    Get
      Return CDataTextBox.MaxLength
    End Get
    Set(ByVal Value As Integer)
      CDataTextBox.MaxLength = Value
    End Set
  End Property

  Public Sub SelectFullContent() Implements IFullySelectableControl.SelectFullContent
    CDataTextBox.Focus()
    CDataTextBox.SelectFullContent()
  End Sub
End Class
