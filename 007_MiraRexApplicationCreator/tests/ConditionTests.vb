Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.RowRestrictionExpressions
Imports MiraRex.ApplicationCreator.SqlServer
Imports Xunit

Public Class ConditionTests

  Private Shared Function CustomerTable() As Table
    Dim database As New DatabaseDefinition("ConditionDb")
    Dim customer As Table = database.Tables.Add("Customer")
    customer.Fields.Add(New StringField("CustomerName", False, 1, 80))
    customer.Fields.Add(New BooleanField("IsActive", True))
    Return customer
  End Function

  Private Shared ReadOnly NativeArgs As New GetSqlServerConditionArgs(ISqlServerCondition.FieldSource.NativeTable, Nothing, ISqlServerCondition.FieldSource.NativeTable)

  <Theory>
  <InlineData(ComparisonType.Equals, "=")>
  <InlineData(ComparisonType.Unequals, "<>")>
  <InlineData(ComparisonType.SmallerThan, "<")>
  <InlineData(ComparisonType.SmallerOrEqual, "<=")>
  <InlineData(ComparisonType.GreaterThan, ">")>
  <InlineData(ComparisonType.GreaterOrEqual, ">=")>
  <InlineData(ComparisonType.StringLike, "LIKE")>
  Public Sub ComparisonRestrictionWritesTheOperatorOfEachComparisonType(comparison As ComparisonType, sqlOperator As String)
    Dim nameField As Field = CustomerTable().Fields("CustomerName")
    Dim expression As New ComparisonRowRestrictionExpression(New FieldTerm(nameField), comparison, New StringConstantTerm("O'Neil"))
    Assert.Equal("(dbo.Customer.CustomerName " & sqlOperator & " N'O''Neil')", expression.GetSqlServerCondition(NativeArgs))
  End Sub

  <Fact>
  Public Sub LogicalExpressionsAndConditionBuilderCombineConditions()
    Dim customer As Table = CustomerTable()
    Dim active As New BooleanFieldHasValueExpression(DirectCast(customer.Fields("IsActive"), BooleanField), True)
    Dim either As New OrExpression(active, New NotExpression(New IsNullExpression(New FieldTerm(customer.Fields("CustomerName")))))
    Dim both As New AndExpression(either, New CurrentUserIsInRoleExpression(New Role("Clerk")))
    Assert.Equal("(((dbo.Customer.IsActive = 1) OR NOT((dbo.Customer.CustomerName IS NULL))) AND (IS_MEMBER('Clerk') = 1))",
                 both.GetSqlServerCondition(NativeArgs))

    Dim builder As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
    builder.AddExpression("a=1 AND b=2")
    Assert.Equal("a=1 AND b=2", builder.ToString())
    builder.AddExpression(String.Empty)
    builder.AddExpression(active.GetSqlServerCondition(NativeArgs))
    Assert.Equal("(a=1 AND b=2) OR ((dbo.Customer.IsActive = 1))", builder.ToString())
  End Sub

End Class
