' Wraps an inner data text box as an e-mail field editor with clear and browse buttons, passing
' its value, field, edit lock and length limit straight through to that box. Each change event
' from the inner box first recalculates the button state in EnableControls, then is raised again
' from this control. Browsing checks the stored value with the e-mail field's own validation and
' then opens it as a mailto target. Clearing stores DBNull and selects the emptied text.
Imports MiraRex.WinForms.Controls
Imports MiraRex.ApplicationCreator.WinForms.DataControls

Public Class EmailTextBox
    Implements IDataControl
    Implements IFullySelectableControl

#Region "Events"
#Region "ContentChanged"
    Public Event ContentChanged As EventHandler Implements IDataControl.ContentChanged
    Protected Sub OnContentChanged()
        RaiseEvent ContentChanged(Me, EventArgs.Empty)
    End Sub
#End Region
#Region "DatabaseValueChanged"
    Public Event DatabaseValueChanged As EventHandler Implements IDataControl.DatabaseValueChanged
    Protected Sub OnDatabaseValueChanged()
        RaiseEvent DatabaseValueChanged(Me, EventArgs.Empty)
    End Sub
#End Region
#Region "NoEditChanged"
    Public Event NoEditChanged As EventHandler Implements IDataControl.NoEditChanged
    Protected Sub OnNoEditChanged()
        RaiseEvent NoEditChanged(Me, EventArgs.Empty)
    End Sub
#End Region
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Without a field, only clear visibility is set, from NoEdit, and ClearEnabled keeps its last
    ''' value. With a field, clear is shown for nullable fields and enabled only if editing is also
    ''' allowed. Browsing counts as possible only when a field is set and the value is not DBNull.
    ''' </summary>
    Private Sub EnableControls()
        If CDataTextBox.Field Is Nothing Then
            ClearVisible = Not CDataTextBox.NoEdit
        Else
            ClearVisible = CDataTextBox.Field.IsNullable
            ClearEnabled = CDataTextBox.Field.IsNullable And Not CDataTextBox.NoEdit
        End If
        BrowseIsPossible = Not (Convert.IsDBNull(Me.DatabaseValue) Or Me.Field Is Nothing)
        BrowseEnabled = True
    End Sub
#End Region

#Region "Messages"
    ''' <summary>
    ''' Does nothing for a DBNull value. Otherwise an empty error message from GetValueErrorMessage
    ''' means the value is valid, and the value is launched as a mailto: link.
    ''' </summary>
    Private Sub EMailTextBox_BrowseClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.BrowseClicked
        Dim ErrorMessage As String
        If Not (Convert.IsDBNull(Me.DatabaseValue)) Then
            ErrorMessage = CType(CDataTextBox.Field, MiraRex.ApplicationCreator.FieldTypes.EmailField).GetValueErrorMessage(Me.DatabaseValue)
            If ErrorMessage.Length = 0 Then
                Try
                    Me.ParentForm.UseWaitCursor = True
                    System.Diagnostics.Process.Start("mailto:" & DirectCast(Me.DatabaseValue, String))
                Finally
                    Me.ParentForm.UseWaitCursor = False
                End Try
            Else
                ' On an invalid address, the message is shown and focus goes back to the text box
                ' so the user can correct it.
                MessageBox.Show(Me, ErrorMessage, "E-Mail schreiben", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.CDataTextBox.Focus()
            End If
        End If
    End Sub
    Private Sub EMailTextBox_ClearClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ClearClicked
        ' Setting DBNull makes the inner box raise its value event, which updates the buttons
        ' through CDataTextBox_DatabaseValueChanged.
        CDataTextBox.DatabaseValue = DBNull.Value
        Me.SelectFullContent()
    End Sub
#End Region
#Region "DataTextBox"
    ''' <summary>
    ''' The three handlers below refresh the button state before raising the event again, so
    ''' subscribers see current button states.
    ''' </summary>
    Private Sub CDataTextBox_ContentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CDataTextBox.ContentChanged
        EnableControls()
        OnContentChanged()
    End Sub
    Private Sub CDataTextBox_DatabaseValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CDataTextBox.DatabaseValueChanged
        EnableControls()
        OnDatabaseValueChanged()
    End Sub
    Private Sub CDataTextBox_NoEditChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CDataTextBox.NoEditChanged
        EnableControls()
        OnNoEditChanged()
    End Sub
#End Region

#Region "Properties"
#Region "Data Controls"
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
            ' Only Nothing or an EmailField is accepted. Any other type throws, and the current
            ' field is kept.
            If Value Is Nothing OrElse TypeOf Value Is ApplicationCreator.FieldTypes.EmailField Then
                Me.CDataTextBox.Field = value
                Me.EnableControls()
            Else
                Throw New ArgumentException("Field must be an EMailField.", "Field")
            End If
        End Set
    End Property
    Public Property NoEdit() As Boolean Implements IDataControl.NoEdit
        Get
            Return Me.CDataTextBox.NoEdit
        End Get
        Set(ByVal value As Boolean)
            ' No direct refresh here, because the inner box's NoEditChanged event triggers
            ' EnableControls.
            Me.CDataTextBox.NoEdit = value
        End Set
    End Property
#End Region
#Region "Other Textbox Properties"
    Public Property MaxLength() As Integer
        Get
            Return Me.CDataTextBox.MaxLength
        End Get
        Set(ByVal value As Integer)
            Me.CDataTextBox.MaxLength = value
        End Set
    End Property
#End Region
#End Region

#Region "IFullySelectableControl"
    Public Overloads Sub SelectFullContent() Implements IFullySelectableControl.SelectFullContent
        ' Focus comes first so the selection applies to the active control.
        Me.CDataTextBox.Focus()
        Me.CDataTextBox.SelectFullContent()
    End Sub
#End Region
End Class
