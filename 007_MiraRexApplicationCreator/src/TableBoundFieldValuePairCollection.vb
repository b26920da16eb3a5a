''' <summary>
''' Field value pairs whose fields all belong to one table.
''' </summary>
Public Class TableBoundFieldValuePairCollection
    Inherits FieldValuePairCollection

    ''' <summary>
    ''' Set once here; each pair's Field must have this table as its Parent.
    ''' </summary>
    Private ReadOnly myTable As Table

    Public Sub New(ByVal table As Table)
        If table Is Nothing Then Throw New ArgumentNullException("table")
        myTable = table
    End Sub

    ''' <summary>
    ''' Returns the table passed to the constructor, never Nothing.
    ''' </summary>
    Public ReadOnly Property Table() As Table
        Get
            Return myTable
        End Get
    End Property

    Protected Overrides Function Validate(ByVal targetIndex As Integer, ByVal item As FieldValuePair) As Boolean
        If MyBase.Validate(targetIndex, item) Then
            ' Tables are compared by reference; a pair with a field from another table throws
            ' instead of returning False.
            If item.Field.Parent IsNot myTable Then Throw New ArgumentException("The field must belong to the table " & myTable.Name & ".", "item")
            Return True
        End If
        Return False
    End Function

End Class
