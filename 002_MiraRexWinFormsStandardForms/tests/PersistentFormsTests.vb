Imports MiraRex.Configuration
Imports MiraRex.WinForms.StandardForms
Imports Xunit

Public Class PersistentFormsTests

  <Fact>
  Public Sub SetupStandardApplicationCanBeCalledBeforeTheFirstForm()
    ' After the set-up has run, a newly created label defaults to GDI text rendering, so
    ' UseCompatibleTextRendering is False.
    ApplicationLauncher.SetupStandardApplication()
    Using form As New Form
      Dim label As New Label With {.Text = "GDI"}
      form.Controls.Add(label)
      form.Show()
      Assert.False(label.UseCompatibleTextRendering)
      form.Close()
    End Using
  End Sub

  <Fact>
  Public Sub PersistentAppearanceFormRestoresItsBoundsTrimmedToTheScreen()
    Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
    ' Persistence goes to a random temporary folder so that saved bounds do not mix with other
    ' settings. The Finally block resets the handler and deletes the folder.
    ConfigurationManager.DefaultPersistenceHandler = New FilePersistenceHandler(folder, folder)
    Try
      Dim area As Rectangle = Screen.PrimaryScreen.WorkingArea
      Using form As New PersistentAppearanceForm With {.Text = "Persisted"}
        form.Show()
        form.Bounds = New Rectangle(area.Left + 20, area.Top + 30, 300, 200)
        form.Close()
      End Using
      Using form As New PersistentAppearanceForm With {.Text = "Persisted"}
        form.Show()
        ' The first form closed after its bounds were set, so this one finds persisted bounds and
        ' is shown with them.
        Assert.True(form.IsPersistedAppearanceAvailable)
        Assert.Equal(New Rectangle(area.Left + 20, area.Top + 30, 300, 200), form.Bounds)
        ' These bounds stick out to the right by 200 pixels and are 50 pixels taller than the
        ' working area.
        form.Bounds = New Rectangle(area.Right - 100, area.Top + 30, 300, area.Height + 50)
        form.Close()
      End Using
      Using form As New PersistentAppearanceForm With {.Text = "Persisted"}
        form.Show()
        ' Traced through: the left edge moves from Right-100 to Right-300 so the width of 300
        ' fits, the top moves to area.Top, and the height is trimmed to area.Height.
        Assert.Equal(New Rectangle(area.Right - 300, area.Top, 300, area.Height), form.Bounds)
        ' Partly off the left edge: moved in, the size kept.
        form.Bounds = New Rectangle(-50, area.Top + 30, 300, 200)
        form.Close()
      End Using
      Using form As New PersistentAppearanceForm With {.Text = "Persisted"}
        form.Show()
        ' The left edge moves from -50 to 0, while the top, width and height stay as they were
        ' saved.
        Assert.Equal(New Rectangle(0, area.Top + 30, 300, 200), form.Bounds)
        form.Close()
      End Using
    Finally
      ConfigurationManager.DefaultPersistenceHandler = Nothing
      IO.Directory.Delete(folder, True)
    End Try
  End Sub

End Class
