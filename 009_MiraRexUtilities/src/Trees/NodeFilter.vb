' Predicate delegate deciding whether a given tree node is accepted.
Namespace Trees

	Public Delegate Function NodeFilter(Of TPayload)(ByVal node As Node(Of TPayload)) As Boolean

End Namespace
