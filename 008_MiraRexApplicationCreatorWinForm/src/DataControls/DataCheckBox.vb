' Binds a check box to a nullable Boolean database value. Checked maps to True, Unchecked to False
' and Indeterminate to DBNull, in both directions. Every CheckStateChanged, whether from the user
' or from the DatabaseValue setter, raises ContentChanged and DatabaseValueChanged. A click pushes
' the current value into the data bindings at once.
Imports System.Windows.Forms
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator

Namespace DataControls

''' <summary>
''' Trägt den Inhalt in das DatabaseValue-Feld ein.
''' </summary>
Public Class DataCheckBox
  Inherits CheckBox
  Implements IDataControl
  Public Event ContentChanged As EventHandler Implements IDataControl.ContentChanged
  Public Event DatabaseValueChanged As EventHandler Implements IDataControl.DatabaseValueChanged
  Public Event NoEditChanged As EventHandler Implements IDataControl.NoEditChanged

  Protected Sub OnContentChanged()
    RaiseEvent ContentChanged(Me, EventArgs.Empty)
  End Sub

  Protected Sub OnDatabaseValueChanged()
    RaiseEvent DatabaseValueChanged(Me, EventArgs.Empty)
  End Sub

  Protected Sub OnNoEditChanged()
    RaiseEvent NoEditChanged(Me, EventArgs.Empty)
  End Sub

  Private Sub DataCheckBox_CheckStateChanged(sender As Object, e As EventArgs) Handles Me.CheckStateChanged
    OnContentChanged()
    OnDatabaseValueChanged()
  End Sub

  ''' <summary>
  ''' Nothing and DBNull both become Indeterminate; any other value must be a boxed Boolean, or
  ''' DirectCast throws InvalidCastException.
  ''' </summary>
  Private Function State(value As Object) As CheckState
    If value Is Nothing OrElse Convert.IsDBNull(value) Then Return CheckState.Indeterminate
    If DirectCast(value, Boolean) Then
      Return CheckState.Checked
    End If
    Return CheckState.Unchecked
  End Function

  Public Property DatabaseValue As Object Implements IDataControl.DatabaseValue
    Get
      Select Case CheckState
        Case CheckState.Checked : Return True
        Case CheckState.Unchecked : Return False
      End Select
      Return DBNull.Value
    End Get
    Set(Value As Object)
      ' Comparing first means assigning the state already shown raises no events.
      If State(Value) <> CheckState Then
        CheckState = State(Value)
        OnDatabaseValueChanged()
      End If
    End Set
  End Property

  Private myField As Field
  Public Property Field As Field Implements IDataControl.Field
    Get
      Return myField
    End Get
    Set(Value As Field)
      ' Nothing is not a BooleanField either, so assigning it throws as well.
      If TypeOf Value Is BooleanField Then
        myField = Value
      Else
        Throw New ArgumentException("Field muss ein BooleanField enthalten.")
      End If
    End Set
  End Property

  Public Property NoEdit As Boolean Implements IDataControl.NoEdit
    Get
      Return Not Enabled
    End Get
    Set(Value As Boolean)
      ' Enabled equal to Value means NoEdit currently differs from the request; e.g. NoEdit = True
      ' while Enabled is True disables the box and raises NoEditChanged.
      If Enabled = Value Then
        Enabled = Not Value
        OnNoEditChanged()
      End If
    End Set
  End Property

  Private Sub DataCheckBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
    Dim b As System.Windows.Forms.Binding
    ' WriteValue pushes each binding's value to its data source right on the click, without
    ' waiting for the control to be validated.
    For Each b In DataBindings
      b.WriteValue()
    Next
  End Sub
End Class
End Namespace
