''' <summary>
''' A field together with a value for it, as entered in a wizard step, a filter or a runtime
''' calculated display. ValueChanged is raised when Value changes.
''' </summary>
Public Class FieldValuePair

    Private ReadOnly myField As Field
    Private myValue As Object

    Public Sub New(ByVal field As Field, ByVal value As Object)
        If field Is Nothing Then Throw New ArgumentNullException("field")
        myField = field
        myValue = value
    End Sub

    Public ReadOnly Property Field() As Field
        Get
            Return myField
        End Get
    End Property

    Public Event ValueChanged As EventHandler

    Public Property Value() As Object
        Get
            Return myValue
        End Get
        Set(ByVal value As Object)
            If Not Field.AreValuesEqual(myValue, value) Then
                myValue = value
                RaiseEvent ValueChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets Value back to the field's NullOrDefaultValue.
    ''' </summary>
    Public Sub ResetValue()
        Value = myField.NullOrDefaultValue
    End Sub

    ''' <summary>
    ''' Returns Value as T, or nullValue where Value is DBNull or Nothing.
    ''' </summary>
    Public Function ValueTyped(Of T)(ByVal nullValue As T) As T
        If myValue Is Nothing OrElse Convert.IsDBNull(myValue) Then Return nullValue
        Return CType(myValue, T)
    End Function

    ''' <summary>
    ''' Returns Value as a Nullable(Of T), which has no value where Value is DBNull or Nothing.
    ''' </summary>
    Public Function ValueNullable(Of T As Structure)() As T?
        If myValue Is Nothing OrElse Convert.IsDBNull(myValue) Then Return Nothing
        Return CType(myValue, T)
    End Function

End Class
