' Tracks how many values were accepted and the smallest and largest of them. Reset only zeroes the
' count, but because a zero count forces both extremes to be overwritten, the next accepted value
' replaces the stale ones. MinX and MaxX throw until at least one value has been accepted.
Option Explicit On

Namespace Mathematics
    Public Class MinMaxCalculator(Of T As IComparable(Of T))
        Private myCount As Integer

        Private myMinX As T
        Private myMaxX As T

        Public Overridable Sub Reset()
            myCount = 0
        End Sub

        Public Overridable Sub Accept(ByVal value As T)
            ' Nothing values are skipped and not counted; for value types IsNothing is always
            ' false.
            If IsNothing(value) Then _
                Return
            ' Strict comparisons keep the first of several equal extremes.
            If myCount = 0 OrElse value.CompareTo(myMinX) < 0 Then myMinX = value
            If myCount = 0 OrElse value.CompareTo(myMaxX) > 0 Then myMaxX = value

            myCount += 1
        End Sub

        ''' <summary>
        ''' Dispatches to the overridable Accept for each element, so a derived override also sees
        ''' list input; a Nothing list throws when For Each runs.
        ''' </summary>
        Public Sub Accept(ByVal list As IList(Of T))
            For Each value As T In list
                Accept(value)
            Next
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return myCount
            End Get
        End Property

        Public ReadOnly Property MinX() As T
            Get
                If Me.Count = 0 Then _
                    Throw New InvalidOperationException("MinX is only defined if Cout > 0.")
                Return myMinX
            End Get
        End Property

        Public ReadOnly Property MaxX() As T
            Get
                If Me.Count = 0 Then _
                    Throw New InvalidOperationException("MaxX is only defined if Cout > 0.")
                Return myMaxX
            End Get
        End Property
    End Class
End Namespace
