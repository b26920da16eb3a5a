' Extends an SQL Server condition with a Check method that row restriction expressions implement.
Imports MiraRex.ApplicationCreator.SqlServer


Public Interface IRowRestrictionExpression
  Inherits ISqlServerCondition

  Sub Check()
End Interface
