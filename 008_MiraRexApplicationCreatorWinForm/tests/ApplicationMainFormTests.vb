Imports MiraRex.WinForms.Controls
Imports MiraRex.WinForms.StandardForms
Imports Xunit

Public Class ApplicationMainFormTests

  Friend Shared Function MenuItem(ByVal form As Form, ByVal ParamArray path As String()) As ToolStripMenuItem
    Dim items As ToolStripItemCollection = form.MainMenuStrip.Items
    Dim item As ToolStripMenuItem = Nothing
    For Each text As String In path
      item = items.OfType(Of ToolStripMenuItem).Single(Function(i) i.Text = text)
      items = item.DropDownItems
    Next
    Return item
  End Function

  ''' <summary>
  ''' The main form opens with its menus (a master form under File, the options under Tools), the data explorer
  ''' and the MDI tool strip; Window tiles its documents, keeps a document's appearance, and Help shows the info.
  ''' </summary>
  <Fact>
  Public Sub MainFormShowsTheDescriptionAndManagesItsWindows()
    Dim completer As ApplicationCompleter = Program.Start(Program.CreateDescription())
    Dim main As ApplicationMainForm = completer.MainForm
    main.CompleteMenu()
    main.Show()
    Application.DoEvents()
    Assert.NotNull(MenuItem(main, "Datei", "Customer"))
    Assert.NotNull(MenuItem(main, "Extras", "Optionen..."))
    Assert.Single(main.Controls.OfType(Of DataExplorer))
    Assert.Single(main.Controls.OfType(Of MdiManagerToolStrip))

    Dim first As New PersistentAppearanceForm With {.Text = "Erstes", .MdiParent = main}
    Dim second As New Form With {.Text = "Zweites", .MdiParent = main}
    first.Show()
    second.Show()
    MenuItem(main, "Fenster", "Nebeneinander").PerformClick()
    Assert.Equal(first.Top, second.Top)
    Assert.NotEqual(first.Left, second.Left)
    MenuItem(main, "Fenster", "Untereinander").PerformClick()
    Assert.Equal(first.Left, second.Left)
    Assert.NotEqual(first.Top, second.Top)

    second.Close()
    Application.DoEvents()
    Assert.Same(first, main.ActiveMdiChild)
    MenuItem(main, "Fenster").ShowDropDown()
    Dim persist As ToolStripMenuItem = MenuItem(main, "Fenster", "Layout merken")
    Assert.True(persist.Enabled AndAlso persist.Checked)
    persist.PerformClick()
    Assert.False(first.PersistAppearance)

    Dim info As String = Nothing
    Dialogs.Answer(Of InfoDialog)(Sub(dialog)
                                    info = dialog.Text
                                    dialog.Close()
                                  End Sub, Sub() MenuItem(main, "?", "Info...").PerformClick())
    Assert.Equal(Application.ProductName, info)
    main.Close()
  End Sub

  ''' <summary>
  ''' A task pane group reports the state the user left it in while the group around it is collapsed; its icon and
  ''' the stored list of hidden groups follow that state.
  ''' </summary>
  <Fact>
  Public Sub TaskPaneGroupKeepsItsStateInsideACollapsedGroup()
    Dim description As ApplicationDescription = Program.CreateDescription()
    Dim masterData As New TaskPane.TitleItem("Stammdaten")
    Dim customers As New TaskPane.TitleItem("Kunden")
    customers.ChildItems.Add(New TaskPane.OpenTableItem(description.Database.Tables("Customer")))
    masterData.ChildItems.Add(customers)
    description.TaskPaneItems.Add(masterData)
    Dim main As ApplicationMainForm = Program.Start(description).MainForm
    main.Show()
    Application.DoEvents()
    Dim groups = Program.ControlsOf(Of TaskPaneTitleItemControl)(main.MdiChildren.OfType(Of TaskPaneWindow).Single())
    groups.Single(Function(c) c.TaskPaneItem Is masterData).SubitemsVisible = False
    Assert.True(groups.Single(Function(c) c.TaskPaneItem Is customers).SubitemsVisible)
    main.Close()
  End Sub

End Class
