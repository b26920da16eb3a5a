' Collects condition strings and joins them into one expression text, using the AND or OR
' connector chosen when the builder is created. Callers add expressions one by one, then read the
' combined text from ToString. HasCondition tells whether anything was added.
Imports System.Text

Public Class ConditionBuilder

    ''' <summary>
    ''' Holds the added expressions in insertion order, and ToString joins them in that same order.
    ''' </summary>
    Private myConditions As New Specialized.StringCollection
    Private myOperator As ConnectingOperator = ConnectingOperator.ConnectWithAnd

    Public Sub New()

    End Sub

    Public Sub New(ByVal [operator] As ConnectingOperator)
        myOperator = [operator]
    End Sub

    Public ReadOnly Property [Operator]() As ConnectingOperator
        Get
            Return myOperator
        End Get
    End Property

    Public Sub AddExpression(ByVal expression As String)
        ' Null and empty strings are dropped, so they never count toward HasCondition or show up
        ' in the output. Duplicates are kept.
        If expression IsNot Nothing AndAlso expression.Length <> 0 Then
            myConditions.Add(expression)
        End If
    End Sub

    Public ReadOnly Property HasCondition() As Boolean
        Get
            Return myConditions.Count > 0
        End Get
    End Property

    Public Overrides Function ToString() As String
        Select Case myConditions.Count
            Case 0
                Return String.Empty
            Case 1
                ' A single condition is returned as it stands, without parentheses.
                Return myConditions(0)
            Case Else
                Dim builder As New StringBuilder


                ' Despite its name, first starts False and becomes True after the first condition,
                ' so every later condition gets a connector first. For example, "a=1" and "b=2"
                ' with ConnectWithOr give "(a=1) OR (b=2)".
                Dim first As Boolean = False
                Dim condition As String
                Dim enumerator As Specialized.StringEnumerator = myConditions.GetEnumerator
                While enumerator.MoveNext
                    condition = enumerator.Current
                    If first Then
                        Select Case myOperator
                            Case ConnectingOperator.ConnectWithAnd
                                builder.Append(" AND ")
                            Case ConnectingOperator.ConnectWithOr
                                builder.Append(" OR ")
                        End Select
                    Else
                        first = True
                    End If

                    builder.Append("(")
                    builder.Append(condition)
                    builder.Append(")")


                End While
                Return builder.ToString
        End Select
    End Function

    Enum ConnectingOperator
        ConnectWithAnd
        ConnectWithOr
    End Enum
End Class
