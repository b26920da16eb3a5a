''' <summary>
''' Answers the modal windows that a call opens: while the call runs, a timer on the same thread hands each new
''' open form of type T to the answer (which closes it), as a user would, once the form's loop has been idle
''' (a form such as the wizard dialog starts its work on its first idle). A failed answer closes the form and
''' is thrown again once the call is back.
''' </summary>
Public Module Dialogs

  Public Sub Answer(Of T As Form)(ByVal answerForm As Action(Of T), ByVal run As Action)
    Dim seen As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form))
    Dim failure As Exception = Nothing
    Dim idle As New HashSet(Of Form)
    Dim markIdle As EventHandler = Sub() idle.UnionWith(Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible))
    AddHandler Application.Idle, markIdle
    Using timer As New Timer With {.Interval = 100}
      AddHandler timer.Tick, Sub()
                               For Each open As Form In Application.OpenForms.Cast(Of Form).ToArray
                                 If TypeOf open Is T AndAlso open.Visible AndAlso idle.Contains(open) AndAlso seen.Add(open) Then
                                   Try
                                     answerForm(DirectCast(open, T))
                                   Catch ex As Exception
                                     failure = ex
                                     open.Dispose()
                                   End Try
                                 End If
                               Next
                             End Sub
      timer.Start()
      Try
        run()
      Finally
        RemoveHandler Application.Idle, markIdle
      End Try
    End Using
    If failure IsNot Nothing Then Throw New InvalidOperationException("The answer failed: " & failure.Message, failure)
  End Sub

End Module
