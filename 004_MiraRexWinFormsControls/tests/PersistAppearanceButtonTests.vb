Imports MiraRex.Configuration
Imports MiraRex.WinForms.StandardForms
Imports Xunit

Public Class PersistAppearanceButtonTests

    <Fact>
    Public Sub TogglesPersistAppearanceOfItsForm()
        ' A random folder under the temp path gives this run its own place for persisted settings.
        ' The Finally block deletes it.
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        ' The same folder is passed as both arguments of FilePersistenceHandler.
        ConfigurationManager.DefaultPersistenceHandler = New FilePersistenceHandler(folder, folder)
        Try
            Using form As New PersistentAppearanceForm, loose As New Form
                Dim button As New PersistAppearanceButton
                Dim holder As New Panel
                ' The button sits in a Panel, not directly on the form, so it must find the
                ' PersistentAppearanceForm further up its parent chain.
                holder.Controls.Add(button)
                form.Controls.Add(holder)
                form.Show()
                ' cButton is the inner Button of the composite control. Find searches all child
                ' levels by name.
                Dim inner = Find(Of Button)(button, "cButton")
                Assert.True(inner.Enabled)
                Assert.Equal(SystemColors.ControlText, inner.ForeColor)

                ' One click switches the form's PersistAppearance off and greys the inner button's
                ' text.
                inner.PerformClick()
                Assert.False(form.PersistAppearance)
                Assert.Equal(SystemColors.GrayText, inner.ForeColor)

                ' Without such a form above it the button is disabled.
                Dim orphan As New PersistAppearanceButton
                loose.Controls.Add(orphan)
                loose.Show()
                Assert.False(Find(Of Button)(orphan, "cButton").Enabled)
                form.Close()
            End Using
        Finally
            ' Resetting the shared default handler keeps this test's temporary folder from being
            ' used after it is deleted.
            ConfigurationManager.DefaultPersistenceHandler = Nothing
            If IO.Directory.Exists(folder) Then IO.Directory.Delete(folder, True)
        End Try
    End Sub

End Class
