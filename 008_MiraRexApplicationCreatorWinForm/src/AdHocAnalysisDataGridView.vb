''' <summary>
''' The result grid of <see cref="AdHocAnalysisQueryExecutionControl"/>: a DataGridView that the
''' control moves through rows as the arrow, Ctrl+Home and Ctrl+End keys do.
''' </summary>
Public Class AdHocAnalysisDataGridView
  Inherits DataGridView

  Public Sub PressDownKey()
    ProcessDownKey(Keys.Down)
  End Sub

  Public Sub PressUpKey()
    ProcessUpKey(Keys.Up)
  End Sub

  Public Sub GoToFirstRow()
    ProcessHomeKey(Keys.Control Or Keys.Home)
  End Sub

  Public Sub GoToLastRow()
    ProcessEndKey(Keys.Control Or Keys.End)
  End Sub

End Class
