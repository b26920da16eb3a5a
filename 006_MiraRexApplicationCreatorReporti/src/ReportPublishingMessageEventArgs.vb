''' <summary>
''' Carries a progress message with a total and a published report count, all checked in the
''' constructor and then read-only. It also carries a Cancel flag that any handler can set and the
''' raiser can read back.
''' </summary>
Public Class ReportPublishingMessageEventArgs : Inherits EventArgs

  Public Sub New( _
    ByVal message As String, _
    ByVal reportCount As Integer, _
    ByVal publishedReportCount As Integer)

    MyBase.New()

    ' An empty message is rejected too, still as ArgumentNullException.
    If String.IsNullOrEmpty(message) Then
      Throw New ArgumentNullException("message")
    End If

    If reportCount < 0 Then
      Throw New ArgumentOutOfRangeException( _
        "reportCount", "reportCount must not be negative.")
    End If

    ' The published count must lie within 0 to reportCount, so 3 of 5 passes while 6 of 5 throws.
    If publishedReportCount < 0 Or _
       publishedReportCount > reportCount Then
      Throw New ArgumentOutOfRangeException( _
        "publishedReportCount", _
        "publishedReportCount must not be negative " & _
        "or greater than reportCount.")
    End If

    myMessage = message
    myReportCount = reportCount
    myPublishedReportCount = publishedReportCount

  End Sub

  ''' <summary>
  ''' Starts False and is the only field that can change after construction.
  ''' </summary>
  Private myCancel As Boolean
  Private myMessage As String
  Private myReportCount As Integer
  Private myPublishedReportCount As Integer

  Public ReadOnly Property Message() As String
    Get
      Return myMessage
    End Get
  End Property

  Public ReadOnly Property ReportCount() As Integer
    Get
      Return myReportCount
    End Get
  End Property

  Public ReadOnly Property PublishedReportCount() As Integer
    Get
      Return myPublishedReportCount
    End Get
  End Property

  Public Property Cancel() As Boolean
    Get
      Return myCancel
    End Get
    Set(ByVal value As Boolean)
      myCancel = value
    End Set
  End Property

End Class
