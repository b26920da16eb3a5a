' Composes criteria into boolean trees: NotSearchCriteria negates one child, and the AND and OR
' subclasses join any number of children through LogicalBinaryOperatorSearchCriteriaBase.
' Rendering recurses by passing the same style to each child's GetSqlServerExpression, so the
' parameter names or literals come from the leaves. GetNestedCriteria exposes the children, which
' lets SearchCriteriaCollection.FillParameterNumbers walk the tree depth-first and number the
' numbered leaves in order.
Imports MiraRex.Utilities.Collections

Namespace SearchCriteriaTypes
Public Class NotSearchCriteria
    Inherits SearchCriteriaBase

    Public Sub New(ByVal criteria As SearchCriteriaBase)
        If criteria Is Nothing Then
            Throw New ArgumentNullException("criteria")
        End If
        myCriteria = criteria
    End Sub

    Private myCriteria As SearchCriteriaBase
    Public ReadOnly Property Criteria() As SearchCriteriaBase
        Get
            Return myCriteria
        End Get
    End Property

    Public Overrides Function GetSqlServerExpression(ByVal style As SqlServer.SqlServerCriteriaStatementStyle) As String
        ' Example: a child that renders "t.X = @X" yields "NOT(t.X = @X)".
        Return "NOT(" & myCriteria.GetSqlServerExpression(style) & ")"
    End Function

    Public Overrides Function GetNestedCriteria() As System.Collections.Generic.IEnumerable(Of SearchCriteriaBase)
        ' A one-element array, so recursive walks also visit the negated criterion.
        Return New SearchCriteriaBase() {myCriteria}
    End Function
End Class

Public MustInherit Class LogicalBinaryOperatorSearchCriteriaBase
    Inherits SearchCriteriaBase

    ''' <summary>
    ''' op is inserted verbatim between children, and with no criteria arguments the group starts
    ''' out empty.
    ''' </summary>
    Protected Sub New(ByVal op As String, ByVal ParamArray criteria As SearchCriteriaBase())
        If String.IsNullOrEmpty(op) Then
            Throw New ArgumentNullException("op")
        End If
        myOp = op
        For Each c As SearchCriteriaBase In criteria
            myCriteria.Add(c)
        Next c
    End Sub

    Private myCriteria As New UniqueReferenceItemsCollection(Of SearchCriteriaBase)
    Public ReadOnly Property Criteria() As UniqueReferenceItemsCollection(Of SearchCriteriaBase)
        Get
            Return myCriteria
        End Get
    End Property

    Private myOp As String
    Public ReadOnly Property Op() As String
        Get
            Return myOp
        End Get
    End Property

    Public Overrides Function GetSqlServerExpression(ByVal style As SqlServer.SqlServerCriteriaStatementStyle) As String
        Dim sb As New System.Text.StringBuilder()
        For Each c As SearchCriteriaBase In myCriteria
            ' sb is empty only before the first child, because every pass appends at least the
            ' child's own parentheses.
            If sb.Length = 0 Then
                ' Outer parentheses wrap only groups of two or more. For example, AND over a and b
                ' gives "((a) AND (b))", while a single child gives "(a)" and an empty group gives
                ' "".
                If Criteria.Count > 1 Then sb.Append("("c)
            Else
                sb.Append(" "c)
                sb.Append(myOp)
                sb.Append(" "c)
            End If
            sb.Append("("c)
            sb.Append(c.GetSqlServerExpression(style))
            sb.Append(")"c)
        Next c
        If Criteria.Count > 1 Then sb.Append(")"c)
        Return sb.ToString
    End Function

    Public Overrides Function GetNestedCriteria() As System.Collections.Generic.IEnumerable(Of SearchCriteriaBase)
        ' Returns the live collection, so children added later through Criteria are also seen by
        ' parameter numbering.
        Return myCriteria
    End Function
End Class

Public Class OrSearchCriteria
    Inherits LogicalBinaryOperatorSearchCriteriaBase

    Private Const OperatorName As String = "OR"

#Region "Construction"

    Public Sub New()
        MyBase.New(OperatorName)
    End Sub

    Public Sub New(ByVal ParamArray criteria As SearchCriteriaBase())
        MyBase.New(OperatorName, criteria)
    End Sub
#End Region

End Class

Public Class AndSearchCriteria
    Inherits LogicalBinaryOperatorSearchCriteriaBase

    Private Const OperatorName As String = "AND"

#Region "Construction"

    Public Sub New()
        MyBase.New(OperatorName)
    End Sub

    Public Sub New(ByVal ParamArray criteria As SearchCriteriaBase())
        MyBase.New(OperatorName, criteria)
    End Sub
#End Region

End Class
End Namespace
