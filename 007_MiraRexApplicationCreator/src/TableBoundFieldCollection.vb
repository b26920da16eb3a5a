''' <summary>
''' Fields that all belong to one table.
''' </summary>
Public Class TableBoundFieldCollection
    Inherits MiraRex.Utilities.Collections.NonNullItemsCollection(Of Field)

    ''' <summary>
    ''' Set once here; every field admitted must have this table as its Parent.
    ''' </summary>
    Private ReadOnly myTable As Table

    Public Sub New(ByVal table As Table)
        If table Is Nothing Then Throw New ArgumentNullException("table")
        myTable = table
    End Sub

    ''' <summary>
    ''' The base check runs first, and only items it accepts reach the table test.
    ''' </summary>
    Protected Overrides Function Validate(ByVal targetIndex As Integer, ByVal item As Field) As Boolean
        If MyBase.Validate(targetIndex, item) Then
            ' A field of another table throws rather than returning False.
            If item.Parent IsNot myTable Then Throw New ArgumentException("The field must belong to the table " & myTable.Name & ".", "item")
            Return True
        End If
        Return False
    End Function

End Class
