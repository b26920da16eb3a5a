''' <summary>
''' Performs a version update and reports its progress.
''' </summary>
Public Interface IVersionUpdateActor

  Event Progress As EventHandler(Of ProgressEventArgs)

  Sub OnProgress(ByVal e As ProgressEventArgs)

  Function PerformUpdate() As Boolean

  ''' <summary>
  ''' Describes the progress of an update.
  ''' </summary>
  Class ProgressEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' The only writable member: a Progress handler can set it to ask that the update stop.
    ''' </summary>
    Public AbortRequested As Boolean

    Public Sub New(ByVal message As String, ByVal totalItems As Integer, ByVal finishedItems As Integer)
      ' Negative counts throw before any member is assigned.
      If totalItems < 0 Then Throw New ArgumentOutOfRangeException("totalItems")
      If finishedItems < 0 Then Throw New ArgumentOutOfRangeException("finishedItems")
      ' Nothing becomes an empty string, so Message is never Nothing.
      If message Is Nothing Then
        _Message = String.Empty
      Else
        _Message = message
      End If
      _TotalItems = totalItems
      ' Finished items are capped at the total: total 10 with finished 12 stores 10.
      If finishedItems > totalItems Then
        _FinishedItems = totalItems
      Else
        _FinishedItems = finishedItems
      End If
    End Sub

    Public ReadOnly Property Message As String

    Public ReadOnly Property TotalItems As Integer

    Public ReadOnly Property FinishedItems As Integer

  End Class

End Interface
