''' <summary>
''' The field value pairs of a wizard step, a data overview filter or a data accessor's runtime
''' calculated values. A pair is found by its field or by the field's name. PairValueChanged is
''' raised when the value of any contained pair changes.
''' </summary>
Public Class FieldValuePairCollection
    Inherits MiraRex.Utilities.Collections.NonNullItemsCollection(Of FieldValuePair)
    Implements IDisposable

    ''' <summary>
    ''' Provides data for the PairValueChanged event.
    ''' </summary>
    Public Class PairValueChangedEventArgs
        Inherits EventArgs

        Private ReadOnly myPair As FieldValuePair

        Public Sub New(ByVal pair As FieldValuePair)
            If pair Is Nothing Then Throw New ArgumentNullException("pair")
            myPair = pair
        End Sub

        Public ReadOnly Property Pair() As FieldValuePair
            Get
                Return myPair
            End Get
        End Property
    End Class

    Public Event PairValueChanged As EventHandler(Of PairValueChangedEventArgs)

    Protected Overridable Sub OnPairValueChanged(ByVal e As PairValueChangedEventArgs)
        RaiseEvent PairValueChanged(Me, e)
    End Sub

    Private Sub PairValueChangedHandler(ByVal sender As Object, ByVal e As EventArgs)
        OnPairValueChanged(New PairValueChangedEventArgs(CType(sender, FieldValuePair)))
    End Sub

    ''' <summary>
    ''' Adds a pair for field with the field's NullOrDefaultValue.
    ''' </summary>
    Public Overloads Function Add(ByVal field As Field) As FieldValuePair
        If field Is Nothing Then Throw New ArgumentNullException("field")
        Return Add(New FieldValuePair(field, field.NullOrDefaultValue))
    End Function

    Public Overloads Function Add(ByVal field As Field, ByVal value As Object) As FieldValuePair
        Return Add(New FieldValuePair(field, value))
    End Function

    ''' <summary>
    ''' The pair of field, or Nothing if no pair holds it.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal field As Field) As FieldValuePair
        Get
            For Each pair As FieldValuePair In Me
                If pair.Field Is field Then Return pair
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The pair of the field named fieldName, or Nothing if no pair holds such a field.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal fieldName As String) As FieldValuePair
        Get
            For Each pair As FieldValuePair In Me
                If pair.Field.Name = fieldName Then Return pair
            Next
            Return Nothing
        End Get
    End Property

    Public Overloads Function Contains(ByVal field As Field) As Boolean
        Return Item(field) IsNot Nothing
    End Function

    Public Overloads Function Contains(ByVal fieldName As String) As Boolean
        Return Item(fieldName) IsNot Nothing
    End Function

    ''' <summary>
    ''' Resets every pair to its field's NullOrDefaultValue.
    ''' </summary>
    Public Sub ResetValues()
        For Each pair As FieldValuePair In Me
            pair.ResetValue()
        Next
    End Sub

    Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As FieldValuePair)
        MyBase.InsertItem(index, item)
        AddHandler item.ValueChanged, AddressOf PairValueChangedHandler
    End Sub

    Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As FieldValuePair)
        Dim oldItem As FieldValuePair = Me(index)
        MyBase.SetItem(index, item)
        RemoveHandler oldItem.ValueChanged, AddressOf PairValueChangedHandler
        AddHandler item.ValueChanged, AddressOf PairValueChangedHandler
    End Sub

    Protected Overrides Sub RemoveItem(ByVal index As Integer)
        Dim oldItem As FieldValuePair = Me(index)
        MyBase.RemoveItem(index)
        RemoveHandler oldItem.ValueChanged, AddressOf PairValueChangedHandler
    End Sub

    Protected Overrides Sub ClearItems()
        For Each pair As FieldValuePair In Me
            RemoveHandler pair.ValueChanged, AddressOf PairValueChangedHandler
        Next
        MyBase.ClearItems()
    End Sub

    ''' <summary>
    ''' Removes all pairs, so that they no longer report to this collection.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not IsLocked Then Clear()
        GC.SuppressFinalize(Me)
    End Sub

End Class
