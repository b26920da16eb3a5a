' Tests whether the parent field, or its group calculation for aggregates, is null, and negates
' the test when inverted. It needs no input fields, so it never has runtime parameters and always
' counts as used.
Imports System.Xml.Serialization

Namespace AdHocAnalysis

<Serializable()> _
Public Class IsNullCondition
    Inherits ConditionBase

    Public Sub New()
    End Sub

    Public Sub New(ByVal inverted As Boolean)
        Me.Inverted = inverted
    End Sub

    ''' <summary>
    ''' Needs Parent set. For an inverted condition this yields "NOT(&lt;qualified name&gt; IS
    ''' NULL)"; for an aggregate condition the qualified name is first wrapped by the parent's group
    ''' calculation expression.
    ''' </summary>
    Public Overrides Sub BuildCommandText(ByVal context As CommandBuilderContext, ByVal builder As ConditionBuilder)
        Dim expression As New System.Text.StringBuilder()
        expression.Append(GetNotOperator())
        expression.Append("("c)
        Dim qualifiedName As String = Parent.GetQualifiedName(context)
        If IsAggregateCondition Then
            qualifiedName = Parent.GetGroupCalculationExpression(qualifiedName)
        End If
        expression.Append(qualifiedName)
        expression.Append(" IS NULL")
        expression.Append(")"c)
        builder.AddExpression(expression.ToString())
    End Sub

    Public Overrides ReadOnly Property DescriptionBesidesRuntimeParameterDefinitions() As String
        Get
            Return GetAggregationGroupCalculationFriendlyPrefix() & Parent.Field.FriendlyName & " ist " & InvertedText & "leer"
        End Get
    End Property

    ''' <summary>
    ''' Leaves the collection empty, so DatabaseValue rejects every input field.
    ''' </summary>
    Protected Overrides Sub PopulateInputFields()
    End Sub

    Public Overrides ReadOnly Property IsUsedBesidesRuntimeParameterDefinitions() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Never reached through DatabaseValue, because there are no input fields; writing always
    ''' throws.
    ''' </summary>
    Protected Default Overrides Property NativeValue(ByVal inputField As InputField) As Object
        Get
            Return DBNull.Value
        End Get
        Set(ByVal value As Object)
            Throw New InvalidOperationException()
        End Set
    End Property
End Class

End Namespace
