Imports MiraRex.ApplicationCreator.AdHocAnalysis
Imports MiraRex.ApplicationCreator.SqlServer
Imports Xunit

''' <summary>
''' Tests of ad hoc queries over the sample description: the SQL a QueryDefinition writes, how
''' runtime parameters are asked for and passed, the VB code it emits, the date and integer
''' calculators, and Like conditions. Several tests set the shared DefaultObjects, so they rely on
''' that global state rather than on objects of their own.
''' </summary>
Public Class AdHocAnalysisTests

  ''' <summary>
  ''' Orders of customer "Muster" from the first of the month (calculated at run time), the name asked
  ''' for at run time where the caller wants it, largest amount first.
  ''' </summary>
  Private Shared Function OrdersQuery(askForCustomerName As Boolean) As QueryDefinition
    ' Check runs before the query is built, and DefaultObjects then carries the description and a
    ' SQL factory for a local server; the tests here only build statements and fill a command
    ' without executing it.
    Dim application As ApplicationDescription = SampleDescription.Create()
    application.Check()
    DefaultObjects.ApplicationDescription = application
    DefaultObjects.DBFactory = New SqlFactory(New ConstantConnectionStringGetter("Data Source=localhost"))
    Dim order As Table = application.Database.Tables("SalesOrder")
    Dim query As New QueryDefinition(order)
    ' EnsureFieldInfo adds the field to the query where needed and returns its FieldInfo. Only
    ' OrderNumber is marked for display, yet the expected SQL selects Amount as well, because it
    ' carries the sort direction that gives the single ORDER BY item.
    query.EnsureFieldInfo(order.Fields("OrderNumber"), False).DisplayValue = True
    query.EnsureFieldInfo(order.Fields("Amount"), False).SortDirection = FieldInfo.SortDirectionType.Descending

    Dim fromDate As New RangeCondition()
    query.EnsureFieldInfo(order.Fields("OrderDate"), False).Conditions.Add(fromDate)
    ' The calculator is fixed on a reference day, and StartPoint FirstInMonth turns it into the
    ' first of that month, which is the value the expected WHERE clause compares OrderDate
    ' against.
    Dim firstOfMonth As New DateRuntimeParameterCalculator(#2024-05-17#) With {.StartPoint = DateRuntimeParameterCalculatorStartPoint.FirstInMonth}
    fromDate.RuntimeParameterDefinitions.Add(New RuntimeParameterDefinition() With {.InputFieldName = fromDate.FromInputField.Name, .Calculator = firstOfMonth})

    Dim name As New EqualsCondition("Muster")
    ' The name condition sits on a field of Customer, a table reached from SalesOrder, which is
    ' why the expected statement joins CustomerFind as T1 on the order's Customer reference.
    query.EnsureFieldInfo(application.Database.Tables("Customer").Fields("CustomerName"), False).Conditions.Add(name)
    ' Only the name's input is marked QueryAtRuntime, so running the query asks for exactly one
    ' value; the date parameter is filled by its calculator and never asked for.
    If askForCustomerName Then name.RuntimeParameterDefinitions.Add(New RuntimeParameterDefinition() With {.InputFieldName = name.InputField.Name, .QueryAtRuntime = True})
    Return query
  End Function

  <Fact>
  Public Sub QueryDefinitionWritesItsSelectStatement()
    ' UseLiteralValuesForParameters writes values inline: the calculated date as a CONVERT with
    ' style 121 and the name as an N'' literal, with tables read through their Find objects under
    ' aliases T0 and T1.
    Assert.Equal("SELECT T0.SalesOrderOrderNumber AS [SalesOrder.OrderNumber], T0.SalesOrderAmount AS [SalesOrder.Amount] " &
                 "FROM dbo.SalesOrderFind AS T0 INNER JOIN dbo.CustomerFind AS T1 ON T1.ID = T0.SalesOrderCustomer " &
                 "WHERE ((T0.SalesOrderOrderDate >= CONVERT(DATETIME, '2024-05-01 00:00:00', 121))) AND ((T1.CustomerName = N'Muster')) " &
                 "ORDER BY T0.SalesOrderAmount DESC",
                 OrdersQuery(False).GetSqlStatement(SqlStatementStyles.UseLiteralValuesForParameters))
  End Sub

  <Fact>
  Public Sub RuntimeParametersAreAskedForAndPassedAsCommandParameters()
    Dim query As QueryDefinition = OrdersQuery(True)
    Dim asked As Integer
    AddHandler query.QueryRuntimeParameterValues,
      Sub(sender, e)
        asked = e.RuntimeParameterValues.Count
        e.RuntimeParameterValues(0).Value = "Beispiel"
      End Sub
    Using command As New SqlClient.SqlCommand()
      ' With SqlStatementStyles.None the values become command parameters P0 and P1, in the order
      ' the conditions appear in the WHERE clause.
      query.FillCommand(command, SqlStatementStyles.None)
      Assert.Equal(1, asked)
      Assert.Contains("WHERE ((T0.SalesOrderOrderDate >= @P0)) AND ((T1.CustomerName = @P1))", command.CommandText)
      Assert.Equal(#2024-05-01#, command.Parameters("P0").Value)
      Assert.Equal("Beispiel", command.Parameters("P1").Value)
    End Using

    query.ResetActualParameters()
    ' After ResetActualParameters the value must be asked for again. The first handler stays
    ' attached and still runs, but the added one sets Cancel, and a cancelled ask makes
    ' GetSqlStatement return an empty string.
    AddHandler query.QueryRuntimeParameterValues, Sub(sender, e) e.Cancel = True
    Assert.Equal("", query.GetSqlStatement(SqlStatementStyles.None))
  End Sub

  ''' <summary>
  ''' A run cancelled at the ask is asked for again on the next run; a name left empty there asks for the orders of
  ''' customers without a name.
  ''' </summary>
  <Fact>
  Public Sub CancelledRuntimeParametersAreAskedAgainAndAnEmptyAnswerMeansIsNull()
    Dim query As QueryDefinition = OrdersQuery(True)
    Dim asked As Integer
    AddHandler query.QueryRuntimeParameterValues,
      Sub(sender, e)
        asked += 1
        ' The first ask is cancelled and every later one is answered with DBNull.
        If asked = 1 Then e.Cancel = True Else e.RuntimeParameterValues(0).Value = DBNull.Value
      End Sub
    ' The cancelled run keeps no answer, so the next call asks a second time; a DBNull answer
    ' turns the equality into IS NULL instead of a comparison with a null value.
    Assert.Equal("", query.GetSqlStatement(SqlStatementStyles.UseLiteralValuesForParameters))
    Dim sql As String = query.GetSqlStatement(SqlStatementStyles.UseLiteralValuesForParameters)
    Assert.Equal(2, asked)
    Assert.Contains("AND ((T1.CustomerName IS NULL))", sql)
  End Sub

  ''' <summary>
  ''' The VB code copied from the designer sets an inverted condition inside its own With block.
  ''' </summary>
  <Fact>
  Public Sub VisualBasicCodeSetsAnInvertedConditionInsideItsWithBlock()
    Dim query As QueryDefinition = OrdersQuery(False)
    ' Conditions(0) is the name condition added by OrdersQuery; once Inverted is set, the
    ' generated VB code sets that property inside the With block that builds the condition, just
    ' before its End With.
    query.EnsureFieldInfo(DefaultObjects.ApplicationDescription.Database.Tables("Customer").Fields("CustomerName"), False).Conditions(0).Inverted = True
    Assert.Contains("(InsertExpectedCondition))" & Environment.NewLine & ".Inverted = True" & Environment.NewLine & "End With", query.GetVBCode())
  End Sub

  <Theory>
  <InlineData(DateRuntimeParameterCalculatorStartPoint.Day, -1, "2024-05-17")>
  <InlineData(DateRuntimeParameterCalculatorStartPoint.FirstInQuarter, DayOfWeek.Wednesday, "2024-04-03")>
  <InlineData(DateRuntimeParameterCalculatorStartPoint.LastInMonth, DayOfWeek.Thursday, "2024-05-30")>
  <InlineData(DateRuntimeParameterCalculatorStartPoint.LastInTwoYearPeriod, -1, "2025-12-31")>
  Public Sub DateCalculatorFindsThePeriodBoundaryAndWeekday(startPoint As DateRuntimeParameterCalculatorStartPoint, weekday As Integer, expected As String)
    ' Every case starts from the same reference day, a Friday in the middle of a month.
    ' FirstInQuarter with Wednesday: the quarter opens on a Monday, so the answer is two days
    ' later. LastInMonth with Thursday: the month ends on a Friday, so the answer is one day
    ' earlier. LastInTwoYearPeriod reaches the last day of the following year.
    Dim calculator As New DateRuntimeParameterCalculator(#2024-05-17#) With {.StartPoint = startPoint}
    ' A negative weekday leaves OnlyThisDayOfWeek unset, so the Day case returns the reference day
    ' unchanged.
    If weekday >= 0 Then calculator.OnlyThisDayOfWeek = CType(weekday, DayOfWeek)
    Assert.Equal(Date.Parse(expected), calculator.Calculate())
  End Sub

  <Theory>
  <InlineData(IntegerRuntimeParameterCalculatorStartPoint.CurrentYearMonthInYYYYDDFormat, 1, 202406)>
  <InlineData(IntegerRuntimeParameterCalculatorStartPoint.CurrentStartOfQuarterMonth, 0, 4)>
  Public Sub IntegerCalculatorDerivesNumbersFromTheDate(startPoint As IntegerRuntimeParameterCalculatorStartPoint, offset As Integer, expected As Integer)
    ' The YYYYDD start point with Offset 1 gives the year times 100 plus the month after the
    ' reference month; CurrentStartOfQuarterMonth gives 4, the month that opens the reference
    ' day's quarter.
    Assert.Equal(expected, New IntegerRuntimeParameterCalculator(#2024-05-17#) With {.StartPoint = startPoint, .Offset = offset}.Calculate())
  End Sub

  ''' <summary>
  ''' A Like condition turns the user's wildcards into SQL Server's and comes out the same after the query was stored and
  ''' read back.
  ''' </summary>
  <Fact>
  Public Sub LikeConditionTranslatesWildcardsAndSurvivesStoring()
    Dim application As ApplicationDescription = SampleDescription.Create()
    application.Check()
    DefaultObjects.DBFactory = New SqlFactory(New ConstantConnectionStringGetter("Data Source=localhost"))
    Dim customer As Table = application.Database.Tables("Customer")
    Dim query As New QueryDefinition(customer)
    ' FieldInfos.Add on the root returns the new FieldInfo. IsLike takes the user's wildcards, and
    ' the expected pattern shows * becoming % and ? becoming _.
    With query.Root.FieldInfos.Add(customer.Fields("CustomerName"))
      .DisplayValue = True
      .Conditions.IsLike("M*er?")
    End With

    Dim sql As String = query.GetSqlStatement(SqlStatementStyles.UseLiteralValuesForParameters)
    Assert.Contains("(T0.CustomerName LIKE N'M%er_')", sql)
    ' Comparing whole statements shows that the displayed field, the condition and its translated
    ' wildcards all survive Serialize and FromSerialized.
    Dim stored As QueryDefinition = QueryDefinition.FromSerialized(query.Serialize(), False)
    Assert.Equal(sql, stored.GetSqlStatement(SqlStatementStyles.UseLiteralValuesForParameters))
  End Sub

  <Fact>
  Public Sub LikeConditionIsRefusedOnAFieldThatIsNoText()
    Dim application As ApplicationDescription = SampleDescription.Create()
    Dim order As Table = application.Database.Tables("SalesOrder")
    Dim query As New QueryDefinition(order)
    Dim info As FieldInfo = query.Root.FieldInfos.Add(order.Fields("OrderNumber"))
    ' Check is not needed for the refusal: IsLike throws InvalidOperationException as soon as it
    ' is applied to OrderNumber, which is not a text field.
    Assert.Throws(Of InvalidOperationException)(Sub() info.Conditions.IsLike("1*"))
  End Sub

End Class
