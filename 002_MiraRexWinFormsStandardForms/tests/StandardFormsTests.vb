Imports MiraRex.WinForms.StandardForms
Imports Xunit

' The forms share one display and one message loop, so the tests run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class StandardFormsTests

  <Fact>
  Public Sub ShortcutGeneratorGivesControlsAndMenuItemsUniqueMnemonics()
    Using form As New Form
      ' All three menu texts start with "D", so at most one of them can keep its first letter as
      ' the mnemonic and the others must get a later one.
      form.Menu = New MainMenu(New MenuItem() {New MenuItem("Datei"), New MenuItem("Daten"), New MenuItem("Drucken")})
      ' "&Zahl" already carries a mnemonic.
      Dim labels As Label() = {New Label With {.Text = "Name"}, New Label With {.Text = "Nummer"}, New Label With {.Text = "Notiz"}, New Label With {.Text = "&Zahl"}}
      form.Controls.AddRange(labels)
      form.Show()
      Dim generator As New ShortcutGenerator
      ' "Name", "Nummer" and "Notiz" all start with "N", and "&Zahl" already marks "Z", so the
      ' generator has to find other free letters for two of the three "N" labels.
      For Each label As Label In labels
        generator.Add(label)
      Next
      generator.GenerateShortcuts()
      ' The menu goes through the shared overload, apart from the generator that handles the
      ' labels, and each list is checked on its own, so a label and a menu item may still share a
      ' letter.
      ShortcutGenerator.GenerateShortcuts(form.Menu)
      ' Lets the shown form handle its pending messages before the texts are read.
      Application.DoEvents()
      AssertUniqueMnemonics(From label In labels Select label.Text)
      AssertUniqueMnemonics(From item As MenuItem In form.Menu.MenuItems Select item.Text)
      form.Close()
    End Using
  End Sub

  ''' <summary>
  ''' Each text must contain a single "&amp;" (an escaped "&amp;&amp;" fails the check), and the
  ''' letter after the first "&amp;" must be new in the set after upper-casing, so "&amp;Name" and
  ''' "&amp;nummer" would collide on "N".
  ''' </summary>
  Private Shared Sub AssertUniqueMnemonics(ByVal texts As IEnumerable(Of String))
    Dim mnemonics As New HashSet(Of Char)
    For Each text As String In texts
      Assert.Contains("&", text)
      Assert.DoesNotContain("&&", text)
      Assert.True(mnemonics.Add(Char.ToUpper(text(text.IndexOf("&"c) + 1))), text)
    Next
  End Sub

  <Fact>
  Public Sub InfoDialogShowsTitleAndTextAndCloses()
    Dim shownTitle As String = Nothing
    Dim shownTexts As New List(Of String)
    Dim timer As New Timer With {.Interval = 200}
    ' ShowInfoDialog blocks until the dialog closes, so a timer on the same message loop looks for
    ' it every 200 ms; it stops first so a later tick cannot handle the dialog again, reads the
    ' title and every control's text, and closes the dialog through its AcceptButton.
    AddHandler timer.Tick, Sub()
                             For Each open As Form In Application.OpenForms
                               If TypeOf open Is InfoDialog Then
                                 timer.Stop()
                                 shownTitle = open.Text
                                 shownTexts.AddRange(From c As Control In open.Controls Select c.Text)
                                 CType(open.AcceptButton, Button).PerformClick()
                                 Exit For
                               End If
                             Next
                           End Sub
    timer.Start()
    ' Returns only after the tick handler has clicked the dialog's accept button.
    InfoDialog.ShowInfoDialog("Offline-Client", "1.2.3 (Programmstand 01.02.2000)", SystemIcons.Information, Nothing)
    timer.Dispose()
    Assert.Equal("Offline-Client", shownTitle)
    ' The version text has to appear as the whole text of one of the dialog's controls, not only
    ' inside one.
    Assert.Contains("1.2.3 (Programmstand 01.02.2000)", shownTexts)
  End Sub

End Class
