Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.Utilities.Collections
Imports Xunit

''' <summary>
''' Checks of whole descriptions: the sample passes Check and gets its views completed, and faults
''' are reported with their names.
''' </summary>
Public Class DescriptionTests

  <Fact>
  Public Sub CheckAcceptsTheSampleDescriptionAndCompletesItsViews()
    Dim application As ApplicationDescription = SampleDescription.Create()
    application.Check()
    Dim order As Table = application.Database.Tables("SalesOrder")
    Assert.NotNull(order.FindView)
    ' After Check, SalesOrder has a find view whose permissions grant Manager selection from all
    ' tables, and SalesOrder comes last in creatable order.
    Assert.True(order.FindView.Permissions.FindOrAdd(application.Roles("Manager")).PermissionSet(Operations.SelectFromAllTables))
    Assert.Same(order, application.Database.TablesInCreatableOrder().Last())
  End Sub

  <Fact>
  Public Sub FaultsInADescriptionAreNamed()
    Dim application As ApplicationDescription = SampleDescription.Create()
    ' A second table named Customer is refused at once, and the message quotes the name.
    Dim duplicate As NonUniqueItemException = Assert.Throws(Of NonUniqueItemException)(Sub() application.Database.Tables.Add("Customer"))
    Assert.Contains("'Customer'", duplicate.Message)

    ' A reference to a table that was never added to the database.
    application.Database.Tables("SalesOrder").Fields.Add(New ReferenceField(New Table("Supplier"), True))
    ' The unknown referenced table is only found by Check, whose message speaks of the same
    ' database.
    Dim missing As InvalidOperationException = Assert.Throws(Of InvalidOperationException)(Sub() application.Check())
    Assert.Contains("selben Datenbank", missing.Message)
  End Sub

End Class
