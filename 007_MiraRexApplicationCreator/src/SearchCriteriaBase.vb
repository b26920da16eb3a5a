' Abstract base of the search criteria: each one renders a SQL Server condition for a statement
' style, and composite criteria override GetNestedCriteria, which is empty by default.
Imports System.Data.SqlClient
Imports MiraRex.ApplicationCreator.SQLServer

Public MustInherit Class SearchCriteriaBase
    Implements ISqlServerCriteria

    Public MustOverride Function GetSqlServerExpression(ByVal style As SqlServerCriteriaStatementStyle) As String Implements ISqlServerCriteria.GetSqlServerExpression

    Public Overridable Function GetNestedCriteria() As IEnumerable(Of SearchCriteriaBase)
        Return New List(Of SearchCriteriaBase)
    End Function
End Class
