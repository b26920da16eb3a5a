' Binds an enumeration field to a RadioGroup through IDataControl and passes DatabaseValue
' straight to the inherited SelectedDBIndex. Every change the base reports through
' RaiseChangeEvents is forwarded as both ContentChanged and DatabaseValueChanged, so here the two
' events always fire together.
Imports MiraRex.WinForms.Controls

Namespace DataControls

    Public Class DataEnumerationRadioGroup
        Inherits RadioGroup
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

        ''' <summary>
        ''' The base's events run first, then the two IDataControl events, in the same order on each
        ''' change.
        ''' </summary>
        Protected Overrides Sub RaiseChangeEvents()
            MyBase.RaiseChangeEvents()
            OnContentChanged()
            OnDatabaseValueChanged()
        End Sub

        Public Overloads Property DatabaseValue As Object Implements IDataControl.DatabaseValue
            Get
                Return SelectedDBIndex
            End Get
            Set(Value As Object)
                SelectedDBIndex = Value
            End Set
        End Property

        Private myField As Field
        Public Property Field As Field Implements IDataControl.Field
            Get
                Return myField
            End Get
            Set(Value As Field)
                ' Nothing is accepted to unbind; any field type other than EnumerationField throws
                ' ArgumentException.
                If Value Is Nothing OrElse TypeOf Value Is FieldTypes.EnumerationField Then
                    myField = Value
                Else
                    Throw New ArgumentException("Field muss ein EnumerationField enthalten.")
                End If
            End Set
        End Property

        Public Overloads Property NoEdit As Boolean Implements IDataControl.NoEdit
            Get
                Return Not Enabled
            End Get
            Set(Value As Boolean)
                ' Enabled equal to the requested NoEdit means a real change; if nothing changes,
                ' neither Enabled nor the event is touched.
                If Enabled = Value Then
                    Enabled = Not Value
                    OnNoEditChanged()
                End If
            End Set
        End Property

    End Class

End Namespace
