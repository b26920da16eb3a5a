Imports Xunit

Public Class ServerScreensTests

  ''' <summary>
  ''' The screens that read through a SQL Server open without one as far as their first read: the find dialog
  ''' shows a criteria control for each search field, and its search fails on the missing server.
  ''' </summary>
  <Fact>
  Public Sub FindDialogOpensAndItsSearchNeedsTheServer()
    Dim completer As ApplicationCompleter = Program.Start(Program.CreateDescription())
    completer.MainForm.Show()
    Dim customer As Table = completer.ApplicationDescription.Database.Tables("Customer")
    Dim criteria As New List(Of String)
    Dim searchFailure As Exception = Nothing
    Dim result As FindResult = Nothing
    Dialogs.Answer(Of FindDialog)(
      Sub(dialog)
        criteria.AddRange(From c In Program.ControlsOf(Of MiraRex.WinForms.Controls.IDataControl)(dialog) Select c.Field.Name Distinct)
        Dim button = Function(text As String) Program.ControlsOf(Of Button)(dialog).First(Function(b) b.Text.Replace("&", "") = text)
        ' The error goes on to the program's exception handling (ApplicationLauncher), which shows it.
        searchFailure = Assert.ThrowsAny(Of Exception)(Sub() button("Suchen").PerformClick())
        button("Abbrechen").PerformClick()
      End Sub, Sub() result = FindDialog.FindPrimaryKey(completer, customer, False))
    Assert.Contains("CustomerName", criteria)
    Assert.IsType(Of SqlClient.SqlException)(searchFailure)
    Assert.Equal(FindResult.FindResultType.Canceled, result.ResultType)
    completer.MainForm.Close()
  End Sub

  ''' <summary>
  ''' A table with many rows opens its master form through the find dialog: a user who unselects the found row
  ''' and presses OK has chosen nothing, and no form opens.
  ''' </summary>
  <Fact>
  Public Sub FindDialogWithNoRowSelectedOpensNoForm()
    Dim description As ApplicationDescription = Program.CreateDescription()
    Dim customer As Table = description.Database.Tables("Customer")
    customer.ManyRowsExpected = True
    Dim factory As New TableDataFactory
    Dim rows As New DataTable
    rows.Columns.Add(customer.PrimaryKeyField.Name, GetType(Guid))
    rows.Columns.Add("CustomerName", GetType(String))
    rows.Rows.Add(Guid.NewGuid, "Meier")
    factory.Tables("Customer") = rows
    Dim completer As ApplicationCompleter = Program.Start(description, factory)
    completer.MainForm.Show()
    Dim editor As MasterFormEditor = Nothing
    Dialogs.Answer(Of FindDialog)(
      Sub(dialog)
        Dim button = Function(text As String) Program.ControlsOf(Of Button)(dialog).First(Function(b) b.Text.Replace("&", "") = text)
        button("Suchen").PerformClick()
        Program.ControlsOf(Of DataGridView)(dialog).Single(Function(g) g.Name = "cGridResults").ClearSelection()
        button("OK").PerformClick()
      End Sub, Sub() editor = completer.ShowDatabaseForm(customer.MasterForm, False))
    Assert.Null(editor)
    completer.MainForm.Close()
  End Sub

  ''' <summary>
  ''' The find dialog's limit dialog, opened without a limit, closes with Abbrechen: leaving the empty box for the
  ''' Abbrechen button neither keeps the focus in the box nor shows the error message.
  ''' </summary>
  <Fact>
  Public Sub FindMaxRowsDialogCancelsWithAnEmptyBox()
    Dim messages As New List(Of String)
    Dim focused As Control = Nothing
    Dim result As DialogResult
    Dialogs.Answer(Of FindMaxRowsDialog)(
      Sub(dialog)
        Dim cancel As Button = Program.ControlsOf(Of Button)(dialog).First(Function(b) b.Text = "Abbrechen")
        Program.ControlsOf(Of ComboBox)(dialog).Single.Focus()
        Dialogs.Answer(Of Form)(Sub(box)
                                  messages.Add(box.Text)
                                  box.Close()
                                End Sub, Sub() cancel.Focus())
        focused = dialog.ActiveControl
        cancel.PerformClick()
      End Sub,
      Sub()
        Using dialog As New FindMaxRowsDialog
          result = dialog.ShowDialog()
        End Using
      End Sub)
    Assert.Empty(messages)
    Assert.IsType(Of Button)(focused)
    Assert.Equal(DialogResult.Cancel, result)
  End Sub

End Class
