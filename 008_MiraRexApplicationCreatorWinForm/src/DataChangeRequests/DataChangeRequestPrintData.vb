' Read-only data holder for a printed report of one change request, covering requester, handler
' and outcome. The constructor validates its inputs and turns the optional texts into empty
' strings, so those properties never return Nothing. Acceptance is derived from the reject reason
' instead of being stored.
Namespace DataChangeRequests
Public Class DataChangeRequestPrintData
   Public Sub New(ByVal isRequestOnly As Boolean, ByVal requestingUser As String, ByVal requestDate As Date, ByVal requestDetails As ApplicationCreator.DataChangeRequests.DataChangeRequestInfo, ByVal remarksOrReason As String, ByVal rejectReason As String, ByVal errorMessage As String, ByVal handlingUser As String, ByVal handlingDate As Date)
      ' The requesting user may be empty but not Nothing, while the handling user must be neither;
      ' the details are required because RequestDescription calls into them.
      If requestingUser Is Nothing Then Throw New ArgumentNullException("requestingUser")
      If requestDetails Is Nothing Then Throw New ArgumentNullException("requestDetails")
      If String.IsNullOrEmpty(handlingUser) Then Throw New ArgumentNullException("handlingUser")
      ' A pure request cannot carry a reject reason: isRequestOnly True with a reject reason of
      ' "x" throws, while Nothing or an empty string passes.
      If isRequestOnly AndAlso Not String.IsNullOrEmpty(rejectReason) Then Throw New ArgumentException("requestOnly can only be used without rejectReason.")

      myIsRequestOnly = isRequestOnly
      myRequestingUser = requestingUser
      myRequestDate = requestDate
      myRequestDetails = requestDetails

      ' Nothing and empty both become String.Empty, which IsAccepted depends on because it reads
      ' Length.
      If String.IsNullOrEmpty(rejectReason) Then
         myRejectReason = String.Empty
      Else
         myRejectReason = rejectReason
      End If

      If String.IsNullOrEmpty(remarksOrReason) Then
         myRemarksOrReason = String.Empty
      Else
         myRemarksOrReason = remarksOrReason
      End If

      If String.IsNullOrEmpty(errorMessage) Then
         myErrorMessage = String.Empty
      Else
         myErrorMessage = errorMessage
      End If

      myHandlingUser = handlingUser
      myHandlingDate = handlingDate
   End Sub

   Private myIsRequestOnly As Boolean
   Private myRequestingUser As String
   Private myRequestDate As Date
   Private myRequestDetails As ApplicationCreator.DataChangeRequests.DataChangeRequestInfo
   Private myRejectReason As String
   Private myErrorMessage As String
   Private myHandlingUser As String
   Private myHandlingDate As Date
   Private myRemarksOrReason As String

   Public ReadOnly Property RequestingUser() As String
      Get
         Return myRequestingUser
      End Get
   End Property

   Public ReadOnly Property RequestDate() As Date
      Get
         Return myRequestDate
      End Get
   End Property

   Public ReadOnly Property RequestDescription() As String
      Get
         ' Computed from the request details on every read rather than cached.
         Return myRequestDetails.GetDescription
      End Get
   End Property

   Public ReadOnly Property RemarksOrReason() As String
      Get
         Return myRemarksOrReason
      End Get
   End Property

   Public ReadOnly Property RejectReason() As String
      Get
         Return myRejectReason
      End Get
   End Property

   Public ReadOnly Property ErrorMessage() As String
      Get
         Return myErrorMessage
      End Get
   End Property

   Public ReadOnly Property IsAccepted() As Boolean
      Get
         ' Accepted means there is no reject reason; for example, passing Nothing stores an empty
         ' string with length 0, so this returns True.
         Return Me.RejectReason.Length = 0
      End Get
   End Property

   Public ReadOnly Property IsRequestOnly() As Boolean
      Get
         Return myIsRequestOnly
      End Get
   End Property

   Public ReadOnly Property HandlingUser() As String
      Get
         Return myHandlingUser
      End Get
   End Property

   Public ReadOnly Property HandlingDate() As Date
      Get
         Return myHandlingDate
      End Get
   End Property

   Public ReadOnly Property ApplicationName() As String
      Get
         ' Taken from the global application description, not from constructor input.
         Return DefaultObjects.ApplicationDescription.Name
      End Get
   End Property
End Class
End Namespace
