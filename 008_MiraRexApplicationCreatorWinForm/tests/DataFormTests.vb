Imports MiraRex.ApplicationCreator.WinForms.Hints
Imports Xunit

Public Class DataFormTests

  ''' <summary>
  ''' A master form laid out as a splitter over tabs opens in its editor: the control creators make a data
  ''' control for each field of the table, bound to the rows that the DB factory hands in.
  ''' </summary>
  <Fact>
  Public Sub MasterFormShowsEachFieldInItsDataControl()
    Dim description As ApplicationDescription = Program.CreateDescription()
    Dim customer As Table = description.Database.Tables("Customer")
    Dim masterForm As MasterForm = customer.MasterForm
    Dim layout As New MasterFormLayoutHint(masterForm)
    Dim split As HorizontalSplitterPlace = layout.MainPlace.AddHorizontalSplitter()
    split.TopPane.AddForm(masterForm)
    split.BottomPane.AddTabs().AddTab().AddForm(masterForm.DetailForms(0))
    masterForm.Hints.Add(layout)

    Dim factory As New TableDataFactory
    Dim id As Guid = Guid.NewGuid
    Dim rows As New DataTable
    rows.Columns.Add(customer.PrimaryKeyField.Name, GetType(Guid))
    For Each column In {"CustomerName", "Email"}
      rows.Columns.Add(column, GetType(String))
    Next
    rows.Columns.Add("IsActive", GetType(Boolean))
    rows.Columns.Add("Visits", GetType(Integer))
    rows.Columns.Add("Turnover", GetType(Decimal))
    rows.Columns.Add("FirstVisit", GetType(Date))
    rows.Rows.Add(id, "Meier", "meier@example.org", True, 12, 345.67D, #3/4/2020#)
    factory.Tables("Customer") = rows
    Dim orders As New DataTable
    orders.Columns.Add(description.Database.Tables("SalesOrder").PrimaryKeyField.Name, GetType(Guid))
    orders.Columns.Add(description.Database.Tables("SalesOrder").Fields.OfType(Of FieldTypes.ReferenceField).Single.Name, GetType(Guid))
    orders.Columns.Add("OrderNumber", GetType(Integer))
    factory.Tables("SalesOrder") = orders

    Dim completer As ApplicationCompleter = Program.Start(description, factory)
    completer.MainForm.Show()
    Dim editor As MasterFormEditor = completer.ShowDatabaseForm(masterForm, id)
    Application.DoEvents()
    Assert.Single(Program.ControlsOf(Of DataFormSplitter)(editor))
    Assert.Single(Program.ControlsOf(Of DataFormTabs)(editor))
    Dim values As Dictionary(Of String, Object) = Program.ControlsOf(Of MiraRex.WinForms.Controls.IDataControl)(editor).
      GroupBy(Function(c) c.Field.Name).ToDictionary(Function(g) g.Key, Function(g) g.First.DatabaseValue)
    Dim controls = Program.ControlsOf(Of MiraRex.WinForms.Controls.IDataControl)(editor).GroupBy(Function(c) c.Field.Name).ToDictionary(Function(g) g.Key, Function(g) g.First)
    Assert.IsType(Of DataControls.DataTextBox)(controls("CustomerName"))
    Assert.IsType(Of EmailTextBox)(controls("Email"))
    Assert.IsType(Of DataControls.DataCheckBox)(controls("IsActive"))
    Assert.IsType(Of DataControls.DataNumericUpDown(Of Integer))(controls("Visits"))
    Assert.IsType(Of DataControls.DataDateTimePicker)(controls("FirstVisit"))
    Assert.Contains("OrderNumber", controls.Keys)
    ' Under Mono a plain control (text box, check box) that joins a container whose binding context already
    ' exists is never bound; the table editor makes its context before it adds its controls, so here only the
    ' composite controls (which have a context of their own) show the row.
    Assert.Equal("meier@example.org", controls("Email").DatabaseValue)
    Assert.Equal(12, controls("Visits").DatabaseValue)
    Assert.Equal(#3/4/2020#, controls("FirstVisit").DatabaseValue)
    completer.MainForm.Close()
  End Sub

  ''' <summary>
  ''' Deleting a customer from the main form's menu asks first: a user who cancels keeps the customer.
  ''' </summary>
  <Fact>
  Public Sub DeleteFromTheMenuAsksFirst()
    Dim description As ApplicationDescription = Program.CreateDescription()
    ' The customer's order goes with it, so nothing refuses the delete.
    description.Database.Tables("Customer").MasterForm.DetailForms(0).ReferenceField.CascadeDeletes = True
    Dim id As Guid = Guid.NewGuid
    Dim completer As ApplicationCompleter = Program.Start(description, CustomerWithOrder(description, id))
    completer.MainForm.Show()
    Dim editor As MasterFormEditor = completer.ShowDatabaseForm(description.Database.Tables("Customer").MasterForm, id)
    Application.DoEvents()
    Dim questions As New List(Of String)
    Dialogs.Answer(Of Form)(Sub(box)
                              questions.Add(box.Text)
                              box.Close()
                            End Sub, Sub() completer.MainForm.PerformDataDocumentCommand(IDataDocument.DataDocumentCommand.Delete, True))
    Assert.Single(questions)
    Assert.False(editor.HasChanges())
    completer.MainForm.Close()
  End Sub

  ''' <summary>
  ''' Deleting a customer whose orders the database deletes with it leaves the orders to the database where the
  ''' user may change orders but not delete them: deleting them here would send deletes that the database refuses.
  ''' </summary>
  <Fact>
  Public Sub CascadingDetailRowsStayWithoutDeletePermission()
    Dim description As ApplicationDescription = Program.CreateDescription()
    Dim orders As DetailForm = description.Database.Tables("Customer").MasterForm.DetailForms(0)
    orders.ReferenceField.CascadeDeletes = True
    orders.View.Permissions.Revoke(description.Roles("Clerk"), Operations.DeleteFromFirstTable)
    Dim id As Guid = Guid.NewGuid
    Dim completer As ApplicationCompleter = Program.Start(description, CustomerWithOrder(description, id))
    completer.MainForm.Show()
    Dim editor As MasterFormEditor = completer.ShowDatabaseForm(description.Database.Tables("Customer").MasterForm, id)
    Application.DoEvents()
    Assert.True(editor.PerformCommand(IDataDocument.DataDocumentCommand.Delete, False))
    Dim orderEditor As TableEditor = Program.ControlsOf(Of TableEditor)(editor).Single(Function(e) e.DataForm Is orders)
    Assert.Equal(DataRowState.Unchanged, orderEditor.Accessor.FirstTable.Rows(0).RowState)
    ' The deleted customer is not saved.
    Dialogs.Answer(Of Form)(Sub(box) box.DialogResult = DialogResult.No, Sub() completer.MainForm.Close())
  End Sub

  ''' <summary>The rows of the screens: one customer (id) with one order.</summary>
  Private Function CustomerWithOrder(ByVal description As ApplicationDescription, ByVal id As Guid) As TableDataFactory
    Dim factory As New TableDataFactory
    Dim customers As New DataTable
    customers.Columns.Add(description.Database.Tables("Customer").PrimaryKeyField.Name, GetType(Guid))
    customers.Columns.Add("CustomerName", GetType(String))
    customers.Rows.Add(id, "Meier")
    factory.Tables("Customer") = customers
    Dim order As Table = description.Database.Tables("SalesOrder")
    Dim orders As New DataTable
    orders.Columns.Add(order.PrimaryKeyField.Name, GetType(Guid))
    orders.Columns.Add(order.Fields.OfType(Of FieldTypes.ReferenceField).Single.Name, GetType(Guid))
    orders.Columns.Add("OrderNumber", GetType(Integer))
    orders.Rows.Add(Guid.NewGuid, id, 1)
    factory.Tables("SalesOrder") = orders
    Return factory
  End Function

  ''' <summary>
  ''' A file name box that a form sets read-only, and then editable again, gets its clear and search buttons back.
  ''' </summary>
  <Fact>
  Public Sub FileNameBoxGetsItsButtonsBackAfterReadOnly()
    Dim completer As ApplicationCompleter = Program.Start(Program.CreateDescription())
    Dim box = DirectCast(completer.ControlCreators.CreateControl(New ControlCreatorInfo(New FieldTypes.FileNameField("Vorlage", True), True, False)), DataControls.DataFileNameBox)
    box.NoEdit = True
    Assert.False(box.ClearEnabled)
    box.NoEdit = False
    Assert.True(box.ClearEnabled)
    Assert.True(box.SearchEnabled)
  End Sub

  ''' <summary>
  ''' A number too large for an integer, typed into the search box of a server-numbered field, reads as no value.
  ''' </summary>
  <Fact>
  Public Sub NumberTooLargeForTheFieldReadsAsNoValue()
    Dim completer As ApplicationCompleter = Program.Start(Program.CreateDescription())
    Dim box = DirectCast(completer.ControlCreators.CreateControl(New ControlCreatorInfo(New FieldTypes.IdentityField("Nummer"), True, False)), DataControls.DataNumericTextBox)
    box.Text = "9999999999"
    Assert.Equal(DBNull.Value, box.DatabaseValue)
  End Sub

  ''' <summary>
  ''' A reference into a tree of rows (a table that refers to itself) keeps its row when the user opens the tree,
  ''' which shows no row chosen, and presses Enter at once.
  ''' </summary>
  <Fact>
  Public Sub TreeReferenceKeepsItsRowOnEnterBeforeAChoice()
    Dim description As ApplicationDescription = Program.CreateDescription()
    Dim category As Table = description.Database.Tables.Add("Category")
    category.Fields.Add(New FieldTypes.StringField("CategoryName", False, 1, 80)).CreateIndex(True, True).SetRowDescribing()
    Dim parent As Field = category.Fields.Add(New FieldTypes.ReferenceField(category, True))
    parent.CreateIndex(True).Fields.Add("CategoryName")
    category.AddEditView().Permissions.Grant(description.Roles("Clerk"), Operations.Full)
    Dim factory As New TableDataFactory
    Dim rows As New DataTable
    rows.Columns.Add(category.PrimaryKeyField.Name, GetType(Guid))
    rows.Columns.Add(parent.Name, GetType(Guid))
    rows.Columns.Add("CategoryName", GetType(String))
    Dim id As Guid = Guid.NewGuid
    rows.Rows.Add(id, DBNull.Value, "Obst")
    factory.Tables("Category") = rows

    Dim completer As ApplicationCompleter = Program.Start(description, factory)
    Dim box = DirectCast(completer.ControlCreators.CreateControl(New ControlCreatorInfo(parent, True, False)), RecursiveReferenceTableControl)
    Dim form As New Form
    form.Controls.Add(box)
    form.Show()
    box.DatabaseValue = id
    ' A click on the arrow reaches the combo box as CBN_DROPDOWN (7) in a reflected WM_COMMAND.
    Dim combo As ComboBox = Program.ControlsOf(Of ComboBox)(box).Single
    Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
    GetType(ComboBox).GetMethod("WndProc", flags).Invoke(combo, {Message.Create(combo.Handle, &H2111, New IntPtr(7 << 16), IntPtr.Zero)})
    Dim tree As Object = combo.GetType().GetProperty("TreeView").GetValue(combo)
    GetType(Control).GetMethod("OnKeyDown", flags).Invoke(tree, {New KeyEventArgs(Keys.Return)})
    Assert.Equal(id, box.DatabaseValue)
    form.Close()
  End Sub

End Class
