Imports MiraRex.ApplicationCreator.FieldTypes

' The descriptions share DefaultObjects, which a program sets once at its start: the tests run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A small application description shared by the tests: customers, orders referencing them, a view,
''' a procedure, two roles and their permissions.
''' </summary>
Public Module SampleDescription

  ''' <summary>Each call starts like a program: DefaultObjects is cleared, and the new description becomes its default.</summary>
  Public Function Create() As ApplicationDescription
    DefaultObjects.Reset()
    Dim application As New ApplicationDescription("SampleShop")
    application.Database = New DatabaseDefinition("SampleShopDb")
    Dim clerk As Role = application.Roles.Add("Clerk", "Sales clerk")
    Dim manager As Role = application.Roles.Add("Manager")

    Dim customer As Table = application.Database.Tables.Add("Customer")
    customer.Fields.Add(New StringField("CustomerName", False, 1, 80)).CreateIndex(True, True).SetRowDescribing()
    customer.Fields.Add(New EmailField("Email", True))
    customer.Fields.Add(New BooleanField("IsActive", True))
    customer.AddEditView().Permissions.Grant(clerk, Operations.Full)

    Dim order As Table = application.Database.Tables.Add("SalesOrder")
    order.Fields.Add(New ReferenceField(customer, False))
    order.Fields.Add(New IntegerField("OrderNumber", False, 1, 999999)).CreateIndex(True, True).SetRowDescribing()
    order.Fields.Add(New DateTimeField("OrderDate", False))
    order.Fields.Add(New DecimalField("Amount", True, 0D, 1000000D))
    order.AddEditView().Permissions.Grant(clerk, Operations.Full)
    order.EditView.Permissions.Grant(manager, Operations.SelectFromAllTables)

    order.AddView("LargeOrders", True, False, Nothing).Permissions.Grant(manager, Operations.SelectFromAllTables)
    application.Database.Procedures.Add("CloseOldOrders",
        "DELETE FROM SalesOrder WHERE OrderDate < DATEADD(year, -10, GETDATE());",
        ProcedureUsage.ActionOnly).Permissions.Grant(manager, Operations.SelectFromAllTables)
    Return application
  End Function

End Module
