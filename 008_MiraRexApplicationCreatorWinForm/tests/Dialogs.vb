''' <summary>
''' Answers the modal windows that a call opens: while the call runs, a timer on the same thread hands each new
''' open form of type T to the answer (which closes it), as a user would.
''' </summary>
Public Module Dialogs

  Public Sub Answer(Of T As Form)(ByVal answerForm As Action(Of T), ByVal run As Action)
    Dim seen As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form))
    Using timer As New Timer With {.Interval = 100}
      AddHandler timer.Tick, Sub()
                               For Each open As Form In Application.OpenForms.Cast(Of Form).ToArray
                                 If TypeOf open Is T AndAlso open.Visible AndAlso seen.Add(open) Then answerForm(DirectCast(open, T))
                               Next
                             End Sub
      timer.Start()
      run()
    End Using
  End Sub

End Module
