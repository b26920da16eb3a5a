Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.RowRestrictionExpressions
Imports MiraRex.ApplicationCreator.SqlServer
Imports Xunit

''' <summary>
''' Tests of the SQL Server conditions written by row restriction expressions, the restriction text
''' parser and ConditionBuilder.
''' </summary>
Public Class ConditionTests

  Private Shared Function CustomerTable() As Table
    Dim database As New DatabaseDefinition("ConditionDb")
    Dim customer As Table = database.Tables.Add("Customer")
    customer.Fields.Add(New StringField("CustomerName", False, 1, 80))
    customer.Fields.Add(New BooleanField("IsActive", True))
    Return customer
  End Function

  ''' <summary>
  ''' NativeTable as both field sources makes every condition name its columns as dbo.Table.Column,
  ''' with no alias.
  ''' </summary>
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
    ' The constant holds an apostrophe, which the expected SQL doubles inside the N'' literal for
    ' every operator, LIKE included.
    Dim expression As New ComparisonRowRestrictionExpression(New FieldTerm(nameField), comparison, New StringConstantTerm("O'Neil"))
    Assert.Equal("(dbo.Customer.CustomerName " & sqlOperator & " N'O''Neil')", expression.GetSqlServerCondition(NativeArgs))
  End Sub

  <Fact>
  Public Sub RestrictionTextBuildsLogicalSqlAndConditionBuilderJoinsConditions()
    DefaultObjects.ApplicationDescription = SampleDescription.Create()
    ' Each nested sub-condition gets its own parentheses; ROLE becomes an IS_MEMBER check against
    ' 1, and ISTRUE compares the field with 1.
    Dim restriction As New RowRestrictionBuilder("AND(OR(ISTRUE(Customer.IsActive), NOT(ISNULL(Customer.Email))), ROLE(Clerk), ISSTRING(Customer.CustomerName, 'Muster'))")
    Dim sql As String = restriction.GetSqlServerCondition(NativeArgs)
    Assert.Equal("(((dbo.Customer.IsActive = 1) OR NOT((dbo.Customer.Email IS NULL))) AND (IS_MEMBER('Clerk') = 1) AND (dbo.Customer.CustomerName = N'Muster'))", sql)
    ' With the second argument True, Check throws ArgumentException for a field the table does not
    ' have.
    Assert.Throws(Of ArgumentException)(Sub() Call New RowRestrictionBuilder("ISTRUE(Customer.Missing)", True).Check())

    Dim builder As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
    builder.AddExpression("a=1 AND b=2")
    Assert.Equal("a=1 AND b=2", builder.ToString())
    builder.AddExpression(String.Empty)
    builder.AddExpression(sql)
    ' A single expression is left unwrapped and the empty one adds nothing; once a second
    ' expression arrives, each is parenthesized and they are joined by OR.
    Assert.Equal("(a=1 AND b=2) OR (" & sql & ")", builder.ToString())
  End Sub

  <Fact>
  Public Sub ExistsRestrictionWritesACrossJoinWithoutOnOrWithItsCondition()
    DefaultObjects.ApplicationDescription = SampleDescription.Create()
    Dim restriction As New RowRestrictionBuilder("EXISTS(SalesOrder.Customer ~ Customer.ID)")
    ' Without a bracketed condition the two tables are CROSS JOINed with no ON clause.
    Assert.Equal("EXISTS(SELECT * FROM dbo.SalesOrder CROSS JOIN dbo.Customer)", restriction.GetSqlServerCondition(NativeArgs))
    restriction = New RowRestrictionBuilder("EXISTS(SalesOrder.Customer ~ Customer.ID [ISTRUE(IsActive)])")
    ' The bracketed condition becomes the ON clause of an INNER JOIN and names the column on the
    ' joined table.
    Assert.Equal("EXISTS(SELECT * FROM dbo.SalesOrder INNER JOIN dbo.Customer ON (dbo.Customer.IsActive = 1))", restriction.GetSqlServerCondition(NativeArgs))
  End Sub

End Class
