Option Strict On
Option Explicit On
Option Infer Off

Namespace TableActionTypes
	''' <summary>
	''' Base-class for <see cref="TableActionBase">TableActions</see> which build text.
	''' </summary>
	Public MustInherit Class TextBuildingTableActionBase
		Inherits TableActionBase

		Private myBuilder As ITextBuilder

		Protected Sub New(ByVal name As String, ByVal builder As ITextBuilder)
			' The options are fixed here, so every text-building action has the same row and form
			' rules.
			MyBase.New(name, TableActionOptions.AllowedOnAnyAvailableRowOnAnyForm)
			If builder Is Nothing Then Throw New ArgumentNullException("builder")
			Me.myBuilder = builder
		End Sub

		Public ReadOnly Property Builder() As ITextBuilder
			Get
				Return Me.myBuilder
			End Get
		End Property

		''' <summary>
		''' Builds the text once just to test it. A null or empty result disables the action, and
		''' Action builds the text again.
		''' </summary>
		Public Overrides Function CanOffer(ByVal args As TableActionArgs) As Boolean
			Return MyBase.CanOffer(args) AndAlso _
				Not String.IsNullOrEmpty(Me.Builder.BuildText(args))
		End Function

		''' <summary>
		''' Interface for a text builder.
		''' </summary>
		Public Interface ITextBuilder
			''' <summary>
			''' Builds the text from the given action's argument.
			''' </summary>
			''' <param name="args">The arguments to use.</param>
			''' <returns>A string.
			''' This may be null ("Nothing") in scenarios in which some of the text sources
			''' used are not present in the invoking form.</returns>
			Function BuildText(ByVal args As TableActionArgs) As String
		End Interface
	End Class
End Namespace
