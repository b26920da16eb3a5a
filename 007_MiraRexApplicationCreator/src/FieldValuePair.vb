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

    ''' <summary>The typed reads of Value that the wizard steps and overviews use; null gives 0, Nothing, Guid.Empty or False.</summary>
    Public ReadOnly Property IsDBNull() As Boolean
        Get
            Return Convert.IsDBNull(myValue)
        End Get
    End Property

    Public ReadOnly Property IsTrue() As Boolean
        Get
            Return True.Equals(myValue)
        End Get
    End Property

    Public ReadOnly Property IntegerValue() As Integer
        Get
            Return ValueTyped(Of Integer)(0)
        End Get
    End Property

    Public ReadOnly Property StringValue() As String
        Get
            Return ValueTyped(Of String)(Nothing)
        End Get
    End Property

    Public ReadOnly Property GuidValue() As Guid
        Get
            Return ValueTyped(Of Guid)(Guid.Empty)
        End Get
    End Property

End Class
