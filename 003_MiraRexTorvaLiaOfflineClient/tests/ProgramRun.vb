Imports System.IO
Imports MiraRex.TorvaLia.OfflineClient

''' <summary>
''' Starts the program inside the test as AppStart.Main does, runs a script on its main window once
''' the window idles, then closes the window (a question to save is answered No). Each modal dialog
''' that opens meanwhile is answered by the next queued answer and named in Dialogs.
''' </summary>
Friend Class ProgramRun

    Private ReadOnly myAnswers As New Queue(Of Action(Of Form))
    Private ReadOnly myAnswered As New HashSet(Of Form)

    ''' <summary>The type of each dialog answered while the script ran, in order.</summary>
    Public ReadOnly Property Dialogs As New List(Of String)

    Public Sub Answer(ByVal result As DialogResult)
        myAnswers.Enqueue(Sub(dialog) dialog.DialogResult = result)
    End Sub

    ''' <summary>Answers a file dialog: the name goes into its file name box, then Open or Save.</summary>
    Public Sub AnswerFile(ByVal fileName As String)
        myAnswers.Enqueue(Sub(dialog)
                              For Each box As ComboBox In dialog.Controls.OfType(Of ComboBox)()
                                  If box.DropDownStyle = ComboBoxStyle.DropDown Then box.Text = fileName
                              Next
                              CType(dialog.AcceptButton, Button).PerformClick()
                          End Sub)
    End Sub

    Public Sub AnswerWith(ByVal answer As Action(Of Form))
        myAnswers.Enqueue(answer)
    End Sub

    Public Sub Run(ByVal script As Action(Of MainForm))
        Dim failure As Exception = Nothing
        Dim closing As Boolean = False
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   ' A file dialog shows the same window each time.
                                   myAnswered.RemoveWhere(Function(f) Not f.Visible)
                                   Dim dialog As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not myAnswered.Contains(f))
                                   If dialog Is Nothing Then Return
                                   myAnswered.Add(dialog)
                                   If closing Then
                                       dialog.DialogResult = DialogResult.No
                                   ElseIf myAnswers.Count = 0 Then
                                       Dialogs.Add("unexpected " & dialog.GetType().Name & ": " & dialog.Text)
                                       dialog.DialogResult = DialogResult.Cancel
                                   Else
                                       Dialogs.Add(dialog.GetType().Name)
                                       myAnswers.Dequeue()(dialog)
                                   End If
                               End Sub
        Dim started As EventHandler = Nothing
        started = Sub()
                      RemoveHandler Application.Idle, started
                      Dim form As MainForm = Application.OpenForms.OfType(Of MainForm)().Single()
                      Try
                          script(form)
                      Catch ex As Exception
                          failure = ex
                      End Try
                      closing = True
                      If Not form.IsDisposed Then form.Close()
                  End Sub
        AddHandler Application.Idle, started
        timer.Start()
        Try
            AppStart.Main()
        Finally
            timer.Dispose()
        End Try
        If failure IsNot Nothing Then Throw New Exception("the script failed", failure)
    End Sub

    ''' <summary>Clicks the menu command whose path of texts (without the &amp;) is given.</summary>
    Public Shared Sub Command(ByVal form As Form, ByVal ParamArray path As String())
        Dim items As Menu.MenuItemCollection = form.Menu.MenuItems
        Dim item As MenuItem = Nothing
        For Each text As String In path
            item = items.Cast(Of MenuItem)().Single(Function(i) i.Text.Replace("&", "") = text)
            items = item.MenuItems
        Next
        item.PerformClick()
    End Sub

    ''' <summary>Clicks the menu command; the dialog that it opens gets the answer.</summary>
    Public Sub Command(ByVal form As Form, ByVal answer As DialogResult, ByVal ParamArray path As String())
        Me.Answer(answer)
        ProgramRun.Command(form, path)
    End Sub

    Public Shared ReadOnly Property SamplePath As String
        Get
            Return Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "sample", "Beispiel.SFBPO"))
        End Get
    End Property

End Class
