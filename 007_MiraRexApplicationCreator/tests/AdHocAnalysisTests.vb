Imports MiraRex.ApplicationCreator.AdHocAnalysis
Imports MiraRex.ApplicationCreator.SqlServer
Imports Xunit

Public Class AdHocAnalysisTests

  ''' <summary>
  ''' Orders with a number above 100 and a customer named like M*er?: the statement joins the customer, turns the
  ''' wildcards into SQL Server's and comes out the same after the query was stored and read back.
  ''' </summary>
  <Fact>
  Public Sub QueryDefinitionWritesItsSqlStatementAndSurvivesStoring()
    Dim application As ApplicationDescription = SampleDescription.Create()
    application.Check()
    DefaultObjects.DBFactory = New SqlFactory(New ConstantConnectionStringGetter("Server=localhost;Database=SampleShopDb"))
    Dim order As Table = application.Database.Tables("SalesOrder")
    Dim customer As Table = application.Database.Tables("Customer")
    Dim query As New QueryDefinition(order)
    With query.Root
      With .FieldInfos.Add(order.Fields("OrderNumber"))
        .DisplayValue = True
        .Conditions.IsGreaterThan(100)
      End With
      With .Nodes.Add(customer).FieldInfos.Add(customer.Fields("CustomerName"))
        .DisplayValue = True
        .Conditions.IsLike("M*er?")
      End With
    End With

    Dim sql As String = query.GetSqlStatement(SqlStatementStyles.UseLiteralValuesForParameters)
    Assert.Contains("FROM dbo.SalesOrderFind AS T0 INNER JOIN dbo.CustomerFind AS T1 ON T1.ID = T0.SalesOrderCustomer", sql)
    Assert.Contains("(NOT(T0.SalesOrderOrderNumber <= 100))", sql)
    Assert.Contains("(T1.CustomerName LIKE N'M%er_')", sql)
    Dim stored As QueryDefinition = QueryDefinition.FromSerialized(query.Serialize(), False)
    Assert.Equal(sql, stored.GetSqlStatement(SqlStatementStyles.UseLiteralValuesForParameters))
  End Sub

  <Fact>
  Public Sub LikeConditionIsRefusedOnAFieldThatIsNoText()
    Dim application As ApplicationDescription = SampleDescription.Create()
    Dim order As Table = application.Database.Tables("SalesOrder")
    Dim query As New QueryDefinition(order)
    Dim info As FieldInfo = query.Root.FieldInfos.Add(order.Fields("OrderNumber"))
    Assert.Throws(Of InvalidOperationException)(Sub() info.Conditions.IsLike("1*"))
  End Sub

End Class
