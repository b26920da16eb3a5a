' Shows a multi-value field's stored value as text and changes it through a browse wizard or a
' clear action, driven by buttons or keys. Every change goes through the DatabaseValue setter,
' which turns Nothing into DBNull and serializes object arrays with the field. Only a real change
' raises ContentChanged, then DatabaseValueChanged, and refreshes the text. Field must be set
' before browsing or assigning arrays, because both use it.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.WinForms.Controls
Imports MiraRex.Utilities


Public Class MultiValueFieldControl
    Inherits MiraRex.WinForms.Controls.ReferenceBox
    Implements MiraRex.WinForms.Controls.IDataControl, MiraRex.WinForms.Controls.IFullySelectableControl, MiraRex.WinForms.Controls.IBindingModeControl


#Region "Private members"
    Private myDatabaseValue As Object = DBNull.Value
    Private myField As MultiValueField

    ''' <summary>
    ''' Set by KeyDown when it acts on a key, then read by KeyPress so that the character from the
    ''' same keystroke is swallowed.
    ''' </summary>
    Private myKeyDownWasHandled As Boolean
#End Region

#Region "Construction and Destruction"
    Public Sub New()
        InitializeComponent()
    End Sub
#End Region

#Region "Events"
    Public Event ContentChanged As EventHandler Implements MiraRex.WinForms.Controls.IDataControl.ContentChanged
    Protected Sub OnContentChanged()
        RaiseEvent ContentChanged(Me, EventArgs.Empty)
    End Sub

    Public Event DatabaseValueChanged As EventHandler Implements MiraRex.WinForms.Controls.IDataControl.DatabaseValueChanged
    Protected Sub OnDatabaseValueChanged()
        RaiseEvent DatabaseValueChanged(Me, EventArgs.Empty)
    End Sub

    Public Event NoEditChanged As EventHandler Implements MiraRex.WinForms.Controls.IDataControl.NoEditChanged
    Protected Sub OnNoEditChanged()
        RaiseEvent NoEditChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub MultiValueFieldControl_BrowseClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.BrowseClicked
        Browse()
    End Sub
    ''' <summary>
    ''' The wizard starts from the current stored value, and the value changes only if the wizard is
    ''' confirmed.
    ''' </summary>
    Protected Sub Browse()
        If BrowseVisible = False OrElse BrowseEnabled = False Then Exit Sub

        Dim Wizard As New MultiValueFieldEntryWizard(myField, DatabaseValue)
        If WizardDialog.InvokeWizard(Me, Wizard) Then
            Dim values As Object() = Wizard.GetChosenData
            ' An empty choice is kept as an empty array only when the field allows zero elements
            ' and is not nullable. For example, with MinElements 0 and IsNullable False, choosing
            ' nothing stores the serialized empty array; otherwise it becomes DBNull.
            If values.Length > 0 OrElse (myField.MinElements = 0 AndAlso Not myField.IsNullable) Then
                DatabaseValue = values
            Else
                DatabaseValue = DBNull.Value
            End If
        End If
    End Sub

    Private Sub MultiValueFieldControl_ClearClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.ClearClicked
        Clear()
        ' After clearing, the text box gets focus with its text selected, so keyboard work can go
        ' on.
        SelectFullContent()
    End Sub
    Protected Sub Clear()
        If ClearVisible = False OrElse ClearEnabled = False Then Exit Sub

        DatabaseValue = DBNull.Value
    End Sub

    Private Sub ReferenceTextBox_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ' Keeps the text box as tall as the panel whenever the control is resized.
        CtlText.Height = cPanel.Height
    End Sub

#End Region

    Public Property DatabaseValue() As Object Implements IDataControl.DatabaseValue
        Get
            Return myDatabaseValue
        End Get
        Set(ByVal value As Object)
            ' Nothing becomes DBNull, and DBNull is kept as it is. An object array is replaced by
            ' the field's serialized form, and any other value is stored unchanged.
            If value Is Nothing Then
                value = DBNull.Value
            ElseIf Convert.IsDBNull(value) Then
                ' lasse DBNull zu
            Else
                Dim Values As Object() = TryCast(value, Object())
                If Values IsNot Nothing Then
                    value = myField.Serialize(value)
                End If
            End If

            ' Because of this check, assigning an equal value raises no events and leaves the text
            ' alone.
            If Not Field.AreValuesEqual(value, myDatabaseValue) Then
                myDatabaseValue = value

                OnContentChanged()
                OnDatabaseValueChanged()

                Dim FormattedText As String = myField.FormatValue(myDatabaseValue)
                ' Only the shown text is cut to MaxLength; the stored value stays whole. For
                ' example, with MaxLength 10, a 25-character formatted value shows its first 10
                ' characters.
                If FormattedText.Length > CtlText.MaxLength Then
                    CtlText.Text = FormattedText.Substring(0, CtlText.MaxLength)
                Else
                    CtlText.Text = FormattedText
                End If
            End If
        End Set
    End Property

    ''' <exception cref="MiraRex.Utilities.PropertyNullException">
    ''' Field ist Nothing
    ''' </exception>
    Public Property Field() As Field Implements IDataControl.Field
        Get
            Return myField
        End Get
        Set(ByVal value As Field)
            If value Is Nothing Then Throw New PropertyNullException("Field")

            ' A field that is not a MultiValueField makes this cast throw an InvalidCastException.
            myField = CType(value, MultiValueField)
            BrowseIsPossible = True
        End Set
    End Property

    Public Property NoEdit() As Boolean Implements IDataControl.NoEdit
        Get
            Return Not BrowseEnabled
        End Get
        Set(ByVal value As Boolean)
            ' NoEdit is the inverse of BrowseEnabled, so value equal to BrowseEnabled means the
            ' setting really flips, and only then is NoEditChanged raised.
            If value = BrowseEnabled Then
                BrowseEnabled = Not value
                OnNoEditChanged()
            Else
                BrowseEnabled = Not value
            End If
        End Set
    End Property

    Public ReadOnly Property DataSourceUpdateMode() As System.Windows.Forms.DataSourceUpdateMode Implements MiraRex.WinForms.Controls.IBindingModeControl.DataSourceUpdateMode
        Get
            Return Windows.Forms.DataSourceUpdateMode.OnPropertyChanged
        End Get
    End Property

#Region "IFullySelectableControl Members"

    Public Sub SelectFullContent() Implements MiraRex.WinForms.Controls.IFullySelectableControl.SelectFullContent
        CtlText.Focus()
        CtlText.SelectAll()
    End Sub

#End Region

    Private Sub CtlText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CtlText.KeyDown
        myKeyDownWasHandled = False

        ' Ctrl+O browses only with no Alt or Shift held and only while the browse button is
        ' enabled. Plain Delete or Backspace clears only while the clear button is enabled.
        If e.Control And Not (e.Alt Or e.Shift) Then
            If e.KeyCode = Keys.O And cBrowse.Enabled Then
                myKeyDownWasHandled = True
                e.Handled = True
                Browse()
            End If
        ElseIf (e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back) And Not (e.Alt Or e.Shift Or e.Control) Then
            If cClear.Enabled Then
                myKeyDownWasHandled = True
                e.Handled = True
                Clear()
            End If
        End If
    End Sub
    Private Sub CtlText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CtlText.KeyPress
        ' Drops the character of a keystroke that KeyDown already acted on, so that key does not
        ' also reach the text box.
        e.Handled = myKeyDownWasHandled
    End Sub
End Class
