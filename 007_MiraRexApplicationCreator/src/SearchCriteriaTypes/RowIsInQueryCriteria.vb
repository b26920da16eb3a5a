' Restricts a table to rows whose primary key appears in a subquery, rendering DottedTableAlias,
' the key's view-field name, then IN and the statement in parentheses.
Namespace SearchCriteriaTypes
Public Class RowIsInQueryCriteria
    Inherits ViewFieldSearchCriteriaBase

    Public Sub New(ByVal table As Table, ByVal statementGetter As Func(Of SqlServer.SqlServerCriteriaStatementStyle, String), ByVal parameterName As String)
        MyBase.New(table.FindView.FindDisplayField(table.PrimaryKeyField), ComparisonType.Equals, DBNull.Value, parameterName)
        If statementGetter Is Nothing Then
            Throw New ArgumentNullException("statementGetter")
        End If
        myStatementGetter = statementGetter
    End Sub

    Private myStatementGetter As Func(Of SqlServer.SqlServerCriteriaStatementStyle, String)

    Public Overrides Function GetSqlServerExpression(ByVal style As SqlServer.SqlServerCriteriaStatementStyle) As String
        ' The statement is fetched from the delegate on every render with the same style, so the
        ' subquery and the outer condition share literal or parameter mode.
        Return String.Format("{0}{1} IN ({2})", style.DottedTableAlias, ViewField.Name, myStatementGetter.Invoke(style))
    End Function

End Class
End Namespace
