' Shows an enumeration field's value as the selected index of a combo box and exposes it through
' IDataControl, with null (DBNull) mapped to index -1. Until the control has a handle and is
' visible, a value set through DatabaseValue is kept in supposedValue instead of SelectedIndex.
' CheckVisibility runs on Application.Idle, VisibleChanged, SelectedIndexChanged and every
' DatabaseValue access, and moves that value into the list once the items reach that index.
' Selection changes made by the user raise ContentChanged, DatabaseValueChanged and an immediate
' Validating/Validated pass. Changes made through DatabaseValue are muted by suppressEvents and
' raise only DatabaseValueChanged.
Imports System.ComponentModel
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace DataControls

    Public Class DataEnumerationComboBox
        Inherits ComboBox
        Implements IDataControl

        Public Event ContentChanged As EventHandler Implements IDataControl.ContentChanged
        Protected Sub OnContentChanged()
            RaiseEvent ContentChanged(Me, EventArgs.Empty)
        End Sub

        Public Shadows Event DatabaseValueChanged As EventHandler Implements IDataControl.DatabaseValueChanged
        Protected Sub OnDatabaseValueChanged()
            RaiseEvent DatabaseValueChanged(Me, EventArgs.Empty)
        End Sub

        Public Event NoEditChanged As EventHandler Implements IDataControl.NoEditChanged
        Protected Sub OnNoEditChanged()
            RaiseEvent NoEditChanged(Me, EventArgs.Empty)
        End Sub

        Private myField As EnumerationField

        Private suppressEvents, keyDownWasHandled As Boolean
        ''' <summary>
        ''' Deferred value, where -1 means null; it is used while useSupposedValue is True, that is
        ''' until CheckVisibility has copied it into SelectedIndex.
        ''' </summary>
        Private supposedValue As Integer = -1
        Private useSupposedValue As Boolean = True
        ''' <summary>
        ''' HandleCreated arms handleVisibleChanged; validatingOnly blocks a nested validation pass
        ''' started from SelectedIndexChanged.
        ''' </summary>
        Private handleVisibleChanged, validatingOnly As Boolean

        ''' <summary>
        ''' Nothing and DBNull both become -1, meaning no selection; any other value is converted to
        ''' Integer.
        ''' </summary>
        Private Function DBIndex(value As Object) As Integer
            If value Is Nothing OrElse Convert.IsDBNull(value) Then
                Return -1
            Else
                Return value
            End If
        End Function

        Private Sub CheckVisibility()
            If handleVisibleChanged AndAlso Visible AndAlso supposedValue < Items.Count Then
                ' The flag is cleared before SelectedIndex is set and useSupposedValue only
                ' afterwards, so the SelectedIndexChanged that this assignment triggers neither
                ' re-enters here nor raises change events. With 3 items and supposedValue 5,
                ' nothing happens until the list grows.
                handleVisibleChanged = False
                SelectedIndex = supposedValue
                useSupposedValue = False
            End If
        End Sub

        ''' <summary>
        ''' Runs on every idle cycle, so the deferred value is applied as soon as the conditions
        ''' hold, whichever event made them true.
        ''' </summary>
        Private Sub ApplicationIdleHandler(sender As Object, e As EventArgs)
            CheckVisibility()
        End Sub

        Private Sub DataEnumerationComboBox_HandleCreated(sender As Object, e As EventArgs) Handles Me.HandleCreated
            ' Arms the deferred apply only while no value has been applied to the list yet.
            If useSupposedValue Then handleVisibleChanged = True
        End Sub

        Private Sub DataEnumerationComboBox_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
            CheckVisibility()
        End Sub

        Private Sub DataEnumerationComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Me.SelectedIndexChanged
            CheckVisibility()
            ' DatabaseValue's own sets (suppressEvents) and the deferred apply (useSupposedValue
            ' still True) are filtered out here.
            If Not useSupposedValue And Not suppressEvents Then
                OnContentChanged()
                OnDatabaseValueChanged()
                If Not validatingOnly Then
                    ' Runs Validating and, unless it is cancelled, Validated at once rather than
                    ' when focus leaves; validatingOnly stops a handler that changes the selection
                    ' from starting a nested pass.
                    validatingOnly = True
                    Dim args As New CancelEventArgs()
                    OnValidating(args)
                    If Not args.Cancel Then OnValidated(EventArgs.Empty)
                    validatingOnly = False
                End If
            End If
        End Sub

        Private Sub DataEnumerationComboBox_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
            keyDownWasHandled = False
            ' Delete or Backspace with no modifier clears to null, but only if IsAlwaysNullable is
            ' set or the bound field is nullable; otherwise the key is left to the combo box.
            If (e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back) And Not (e.Alt Or e.Shift Or e.Control) Then
                ' Löschen-Taste gedrückt.
                If myIsAlwaysNullable OrElse (myField IsNot Nothing AndAlso myField.IsNullable) Then
                    keyDownWasHandled = True
                    e.Handled = True
                    SelectedIndex = -1
                    ' The second assignment runs only if the first one did not leave the selection
                    ' cleared.
                    If SelectedIndex >= 0 Then
                        SelectedIndex = -1
                    End If
                End If
            End If
        End Sub

        Private Sub DataEnumerationComboBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
            ' Marks the character of a key that KeyDown already handled as handled too, so
            ' Backspace does not also reach the box's own text handling.
            e.Handled = keyDownWasHandled
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                ' Application.Idle is a static event, so without this removal it would keep
                ' calling into, and referencing, the disposed control.
                RemoveHandler Application.Idle, AddressOf ApplicationIdleHandler
            End If
            MyBase.Dispose(disposing)
        End Sub

        Public Sub New()
            AddHandler Application.Idle, AddressOf ApplicationIdleHandler
        End Sub

        ''' <summary>
        ''' Example: before the control is shown with supposedValue 2, the getter returns 2; once
        ''' shown with SelectedIndex -1, it returns DBNull.
        ''' </summary>
        Public Overloads Property DatabaseValue As Object Implements IDataControl.DatabaseValue
            Get
                CheckVisibility()
                Dim index As Integer
                If useSupposedValue Then
                    index = supposedValue
                Else
                    index = SelectedIndex
                End If
                If index >= 0 Then
                    Return index
                Else
                    Return DBNull.Value
                End If
            End Get
            Set(Value As Object)
                CheckVisibility()
                ' suppressEvents keeps SelectedIndexChanged from raising ContentChanged and the
                ' validation pass; DatabaseValueChanged is raised below, and only when the value
                ' really changes.
                suppressEvents = True
                Dim index As Integer = DBIndex(Value)
                ' In deferred mode any index is stored, and CheckVisibility waits until the items
                ' cover it.
                If useSupposedValue Then
                    If supposedValue <> index Then
                        supposedValue = index
                        OnDatabaseValueChanged()
                    End If
                Else
                    ' An index at or beyond Items.Count is ignored without error and the old
                    ' selection stays; -1 always passes, so null clears the box.
                    If SelectedIndex <> index AndAlso index < Items.Count Then
                        SelectedIndex = index
                        ' Sonderfall:
                        ' Das Setzen des Index funktioniert nicht, wenn die ComboBox
                        ' gerade das Validating-Ereignis auslöst, zum Beispiel, wenn
                        ' der Benutzer einen DataGridView-Eintrag bearbeitet und
                        ' der Fokus weitergeht.
                        If SelectedIndex <> index Then SelectedIndex = index
                        OnDatabaseValueChanged()
                    End If
                End If
                suppressEvents = False
            End Set
        End Property

        Public Property Field As Field Implements IDataControl.Field
            Get
                Return myField
            End Get
            Set(Value As Field)
                ' Only an EnumerationField or Nothing is accepted; the field's IsNullable decides
                ' whether Delete may clear the selection.
                If TypeOf Value Is EnumerationField Then
                    ' Enumerationen.
                    myField = Value
                ElseIf Value Is Nothing Then
                    myField = Nothing
                Else
                    Throw New ArgumentException("Field muss ein EnumerationField enthalten.")
                End If
            End Set
        End Property

        Public Property NoEdit As Boolean Implements IDataControl.NoEdit
            Get
                Return Not Enabled
            End Get
            Set(Value As Boolean)
                ' When Enabled equals the requested NoEdit the state flips, so only then is
                ' NoEditChanged raised; for example, Enabled True and NoEdit set to True.
                If Enabled = Value Then
                    Enabled = Not Value
                    OnNoEditChanged()
                Else
                    Enabled = Not Value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Lets Delete or Backspace clear the value even when no field is set or the field is not
        ''' nullable.
        ''' </summary>
        Private myIsAlwaysNullable As Boolean
        ''' <summary>
        ''' Ruft ab oder legt fest, ob es zulässig ist, das 
        ''' Textfeld freizulassen.
        ''' </summary>
        Public Property IsAlwaysNullable As Boolean
            Get
                Return myIsAlwaysNullable
            End Get
            Set(ByVal value As Boolean)
                myIsAlwaysNullable = value
            End Set
        End Property

    End Class

End Namespace
