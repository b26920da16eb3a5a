Imports MiraRex.Utilities
Imports Xunit

Public Class HistoryNavigatorTests

  <Fact>
  Public Sub GoesBackAndForwardThroughRecordedNodes()
    Dim navigator As New HistoryNavigator(Of String)
    navigator.Record("a")
    navigator.Record("b")
    navigator.Record("c")
    Assert.True(navigator.CanGoBack)
    ' With "a", "b" and "c" recorded, the current node is "c", so one step back lands on "b".
    navigator.GoBack()
    Assert.Equal("b", navigator.CurrentNode)
    Assert.True(navigator.CanGoForward)
    navigator.GoForward()
    Assert.Equal("c", navigator.CurrentNode)
    navigator.GoBack()
    ' Recording "d" while on "b" drops "c" from the forward history, so nothing is left to go
    ' forward to.
    navigator.Record("d")
    Assert.False(navigator.CanGoForward)
  End Sub

End Class
