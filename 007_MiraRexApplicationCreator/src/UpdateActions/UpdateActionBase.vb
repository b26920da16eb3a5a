Partial Public MustInherit Class UpdateActionBase

  ''' <summary>Returns the SQL Server statement(s) of this update action; DetermineUpdateStatement stores them.</summary>
  Protected MustOverride Function GetSqlServerVersioningUpdateStatements() As String

End Class
