' Defines the row and column key for layout cells and the collection that stores a LayoutTable's
' cells under that key. Coordinates are non-negative and compare by value, so two separately built
' coordinates with equal numbers find the same cell.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.Utilities.Collections

Namespace Hints
    ''' <summary>
    ''' The constructor rejects negatives; a default-initialized value is (0, 0).
    ''' </summary>
    Public Structure LayoutCellCoordinate
        Implements IEquatable(Of LayoutCellCoordinate)

        Private myRow As Integer
        Private myColumn As Integer

        Public Sub New(row As Integer, column As Integer)
            If row < 0 Then Throw New ArgumentOutOfRangeException("row")
            If column < 0 Then Throw New ArgumentOutOfRangeException("column")
            Me.myRow = row
            Me.myColumn = column

        End Sub

        Public ReadOnly Property Row As Integer
            Get
                Return Me.myRow
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return Me.myColumn
            End Get
        End Property

        Public Function EqualsCoordinate(other As LayoutCellCoordinate) As Boolean
            Return other.Row = Row AndAlso other.Column = Column
        End Function

        ''' <summary>
        ''' This IEquatable implementation is private, so callers use EqualsCoordinate,
        ''' Equals(Object) or the operators; all of them compare row and column.
        ''' </summary>
        Private Overloads Function Equals(other As LayoutCellCoordinate) As Boolean Implements IEquatable(Of LayoutCellCoordinate).Equals
            Return EqualsCoordinate(other)
        End Function

        ''' <summary>
        ''' A boxed LayoutCellCoordinate with the same row and column is equal; Nothing and values
        ''' of any other type are not.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            If obj IsNot Nothing AndAlso TypeOf obj Is LayoutCellCoordinate Then
                Dim other As LayoutCellCoordinate = DirectCast(obj, LayoutCellCoordinate)
                Return other.Row = Row AndAlso other.Column = Column
            Else
                Return False
            End If
        End Function

        Public Shared Operator =(coordinate1 As LayoutCellCoordinate, coordinate2 As LayoutCellCoordinate) As Boolean
            Return coordinate1.EqualsCoordinate(coordinate2)
        End Operator

        Public Shared Operator <>(coordinate1 As LayoutCellCoordinate, coordinate2 As LayoutCellCoordinate) As Boolean
            Return Not coordinate1.EqualsCoordinate(coordinate2)
        End Operator

        ''' <summary>
        ''' Combines the Int32 hashes, which are the values themselves, with XOR, so (2, 3) and (3,
        ''' 2) both hash to 1; equality still tells them apart.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return Me.Row.GetHashCode Xor Me.Column.GetHashCode
        End Function
    End Structure

    Public Class LayoutTableCellCollection
        Inherits ParentedItemsCollection(Of LayoutTable, LayoutCellCoordinate, LayoutTableCellBase)

        Public Sub New(checkChanges As Boolean, parent As LayoutTable)
            MyBase.New(checkChanges, parent)
        End Sub

        ''' <summary>
        ''' Linear scan over every cell, returning Nothing when no cell sits at the position.
        ''' </summary>
        Public Function At(row As Integer, column As Integer) As LayoutTableCellBase
            For Each cell As LayoutTableCellBase In Me
                If cell.Coordinate.Row = row AndAlso cell.Coordinate.Column = column Then Return cell
            Next cell

            Return Nothing
        End Function


    End Class

End Namespace
