Imports Xunit

''' <summary>
''' Drives the options dialog through the main form's menu, then shows that a PersistentOptionsForm
''' restores a data control's value on the next form.
''' </summary>
Public Class OptionDialogTests

  ''' <summary>
  ''' Tools > Options shows the user options; a changed value is kept through MiraRex.Configuration. A
  ''' PersistentOptionsForm keeps the values of its data controls the same way.
  ''' </summary>
  <Fact>
  Public Sub OptionsAreShownChangedAndKept()
    ' Start points the configuration's default persistence handler at a new random temp folder, so
    ' stored options begin empty and the user's own settings stay untouched.
    Dim completer As ApplicationCompleter = Program.Start(Program.CreateDescription())
    Dim main As ApplicationMainForm = completer.MainForm
    main.CompleteMenu()
    main.Show()
    Dim shown As New List(Of String)
    ' The first delegate fills in the OptionDialog; the second opens it by clicking the menu item.
    Dialogs.Answer(Of OptionDialog)(Sub(dialog)
                                      ' Single throws unless the dialog holds exactly one
                                      ' FieldEntry, nested controls included.
                                      Dim entry As FieldEntry = Program.ControlsOf(Of FieldEntry)(dialog).Single
                                      shown.AddRange(From c In Program.ControlsOf(Of Label)(entry) Select c.Text)
                                      entry.FieldValue("FormScalingPercent") = 150
                                      entry.FieldValue("AskBeforeApplicationQuit") = True
                                      ' Accepting is what commits both changed values.
                                      CType(dialog.AcceptButton, Button).PerformClick()
                                    End Sub,
                                    Sub() ApplicationMainFormTests.MenuItem(main, "Extras", "Optionen...").PerformClick())
    Assert.Contains(shown, Function(text) text.Contains("Skalierung der Ansicht"))
    ' Setting 100 in memory and then loading again shows that 150 was stored: without storage,
    ' Load would leave 100 or the default.
    completer.ApplicationDescription.UserOptions("FormScalingPercent").Value = 100
    completer.ApplicationDescription.UserOptions.Load()
    Assert.Equal(150, completer.ApplicationDescription.UserOptions.GetValue(Of Integer)("FormScalingPercent"))
    Assert.True(completer.GetAskBeforeQuitOption())
    main.Dispose()

    Dim field As New FieldTypes.StringField("Remark", True, 0, 40)
    Using form As New PersistentOptionsForm
      form.Controls.Add(New DataControls.DataTextBox With {.Field = field, .Name = "Remark", .DatabaseValue = "gemerkt"})
      form.Show()
      form.Close()
    End Using
    ' The second form's box has the same Name and Field as the first, and after Show it must hold
    ' "gemerkt", the value the first box had when its form closed.
    Using form As New PersistentOptionsForm
      Dim box As New DataControls.DataTextBox With {.Field = field, .Name = "Remark"}
      form.Controls.Add(box)
      form.Show()
      Assert.Equal("gemerkt", box.DatabaseValue)
      form.Close()
    End Using
  End Sub

End Class
