' Binds an integer or long-integer field to a DBNumericUpDown through IDataControl, with TValue
' the value type that DatabaseValue hands out. ContentChanged follows every ValueChanged of the
' base. DatabaseValueChanged is raised only from the base's RaiseChangeEvents, so the two events
' can fire at different times.
Imports MiraRex.WinForms.Controls

Namespace DataControls

    Public Class DataNumericUpDown(Of TValue As Structure)
        Inherits DBNumericUpDown
        Implements IDataControl
        Public Event ContentChanged As EventHandler Implements IDataControl.ContentChanged
        Protected Sub OnContentChanged()
            RaiseEvent ContentChanged(Me, EventArgs.Empty)
        End Sub

        Public Shadows Event DatabaseValueChanged As EventHandler Implements IDataControl.DatabaseValueChanged
        ''' <summary>
        ''' DatabaseValueChanged comes after the base's own change events.
        ''' </summary>
        Protected Overrides Sub RaiseChangeEvents()
            MyBase.RaiseChangeEvents()
            RaiseEvent DatabaseValueChanged(Me, EventArgs.Empty)
        End Sub

        Public Event NoEditChanged As EventHandler Implements IDataControl.NoEditChanged
        Protected Sub OnNoEditChanged()
            RaiseEvent NoEditChanged(Me, EventArgs.Empty)
        End Sub

        Private Sub DataNumericUpDown_ValueChanged(sender As Object, e As EventArgs) Handles MyBase.ValueChanged
            OnContentChanged()
        End Sub

        Public Overloads Property DatabaseValue As Object Implements IDataControl.DatabaseValue
            Get
                ' DBNull passes through unchanged; any other DBValue is cast to TValue, so a
                ' DataNumericUpDown(Of Integer) hands out a boxed Integer.
                If Convert.IsDBNull(DBValue) Then
                    Return DBNull.Value
                Else
                    Return CType(DBValue, TValue)
                End If
            End Get
            Set(Value As Object)
                DBValue = Value
            End Set
        End Property

        Private myField As Field
        Public Property Field As Field Implements IDataControl.Field
            Get
                Return myField
            End Get
            Set(Value As Field)
                ' Only an IntegerField or a LongIntegerField is accepted; Nothing is neither and
                ' throws ArgumentException.
                If (TypeOf Value Is FieldTypes.IntegerField) OrElse (TypeOf Value Is FieldTypes.LongIntegerField) Then
                    myField = Value
                Else
                    Throw New ArgumentException("Field must be an IntegerField or a LongIntegerField.")
                End If
            End Set
        End Property

        Public Property NoEdit As Boolean Implements IDataControl.NoEdit
            Get
                Return Not Me.Enabled
            End Get
            Set(Value As Boolean)
                ' When Enabled equals the requested NoEdit the state really flips, so
                ' NoEditChanged is raised only in that case.
                If Enabled = Value Then
                    Enabled = Not Value
                    OnNoEditChanged()
                Else
                    Enabled = Not Value
                End If
            End Set
        End Property
    End Class

End Namespace
