Imports Xunit

Public Class ApplicationCompleterTests

  ''' <summary>
  ''' The completer checks the description, adds the user options, registers the standard creators and fills
  ''' DefaultObjects; a description that fails its check is refused with its message.
  ''' </summary>
  <Fact>
  Public Sub CompleterTakesAValidDescriptionAndRefusesAnInvalidOne()
    Dim description As ApplicationDescription = Program.CreateDescription()
    Dim completer As ApplicationCompleter = Program.Start(description)
    Assert.Same(completer, ApplicationCompleter.DefaultApplicationCompleter)
    Assert.Same(description, DefaultObjects.ApplicationDescription)
    Assert.Same(completer.DBFactory, DefaultObjects.DBFactory)
    Assert.Equal("SampleShop", completer.MainForm.Text)
    Assert.True(description.UserOptions.Contains("FormScalingPercent"))
    Assert.True(description.UserOptions.Contains("AskBeforeApplicationQuit"))
    Assert.NotEmpty(completer.ControlCreators)
    Assert.NotEmpty(completer.WizardStepControlFactories)
    Assert.NotNull(completer.TaskPaneControlFactory)

    Dim invalid As ApplicationDescription = Program.CreateDescription()
    ' A reference to a table that was never added to the database.
    invalid.Database.Tables("Customer").Fields.Add(New FieldTypes.ReferenceField(New Table("Supplier"), True))
    Dim shown As New List(Of String)
    Dim ex As InvalidOperationException = Assert.Throws(Of InvalidOperationException)(
      Sub() Dialogs.Answer(Of Form)(Sub(box)
                                      shown.Add(box.Text)
                                      box.Close()
                                    End Sub, Sub() Program.Start(invalid)))
    Assert.Contains("selben Datenbank", ex.Message)
    ' The user is told before the error goes on: a message box under the part's name.
    Assert.Equal({"MiraRexApplicationCreatorWinForm"}, shown)
  End Sub

End Class
