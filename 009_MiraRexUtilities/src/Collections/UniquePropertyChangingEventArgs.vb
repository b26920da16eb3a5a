' Carries the value an item proposes for its unique property, so a handler can reject that value
' by throwing before the change takes effect.
Imports System

Namespace Collections
	Public Class UniquePropertyChangingEventArgs(Of TProperty)
		Inherits EventArgs

		Public Sub New(ByVal suggestedValue As TProperty)
			MyBase.New()
			mySuggestedValue = suggestedValue
		End Sub

		Private mySuggestedValue As TProperty

		Public ReadOnly Property SuggestedValue As TProperty
			Get
				Return mySuggestedValue
			End Get
		End Property
	End Class
End Namespace
