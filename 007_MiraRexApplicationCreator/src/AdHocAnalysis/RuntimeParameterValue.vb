Imports MiraRex.Utilities.Collections


Namespace AdHocAnalysis

	''' <summary>
	''' A value that is supplied for a <see cref="RuntimeParameterDefinition">runtime parameter definition</see>
	''' </summary>
	''' <remarks></remarks>
	Public Class RuntimeParameterValue
		Implements IUniqueProperty(Of String)

		' Internals
		Private myInputField As InputField
		Private myRuntimeParameterDefinition As RuntimeParameterDefinition
		Private myValue As Object


		''' <summary>
		''' Creates a new runtime parameter value object
		''' </summary>
		''' <param name="inputField">The input field owning the runtime parameter value.</param>
		''' <param name="runtimeParameterDefinition">The runtime parameter definition corresponding to this value.</param>
		''' <remarks></remarks>
		Public Sub New(ByVal inputField As InputField, ByVal runtimeParameterDefinition As RuntimeParameterDefinition)

			If (inputField Is Nothing) Then Throw New ArgumentNullException("inputField")
			If (runtimeParameterDefinition Is Nothing) Then Throw New ArgumentNullException("runtimeParameterDefinition")

			' The definition must be one of the definitions held by the input field's parent; a
			' definition from another parent is rejected even when it is not Nothing.
			If (Not inputField.Parent.RuntimeParameterDefinitions.Contains(runtimeParameterDefinition)) Then _
			Throw New ArgumentException("runtimeParameterDefinition must belong to condition", "runtimeParameterDefinition")

			myInputField = inputField
			myRuntimeParameterDefinition = runtimeParameterDefinition

		End Sub


		''' <summary>
		''' The inputfield that owns the runtime parameter value
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public ReadOnly Property InputField() As InputField
			Get
				Return myInputField
			End Get
		End Property

		''' <summary>
		''' The runtime parameter definition corresponding to this value.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public ReadOnly Property RuntimeParameterDefinition() As RuntimeParameterDefinition
			Get
				Return myRuntimeParameterDefinition
			End Get
		End Property

		''' <summary>
		''' Gets the suggested value for the runtime parameter value. If a calculator is
		''' supplied for the runtime parameter definition the suggestion is obtained by
		''' calling the calculator's Calculate method. Otherwise the suggestion is taken
		''' from the underlying input field's database value.
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetSuggestedValue() As Object

			' Without a calculator the suggestion falls back to the parent's database value for
			' this field. Nothing is cached here, so each call recomputes and a date calculator
			' can give a different result on another day.
			If (Me.RuntimeParameterDefinition.Calculator Is Nothing) Then
				Return Me.InputField.Parent.DatabaseValue(Me.InputField)
			Else
				Return Me.RuntimeParameterDefinition.Calculator.Calculate
			End If

		End Function

		''' <summary>
		''' The runtime parameter value. If not set by the property setter the value is
		''' initialized with the suggested value (see GetSuggestedValue) when the property
		''' getter is called the first time.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property Value() As Object
			Get

				' Only Nothing triggers the suggestion. The first read stores it, so later reads
				' keep that value even if the suggestion would have changed.
				If (myValue Is Nothing) Then _
				myValue = GetSuggestedValue()

				Return myValue

			End Get
			Set(ByVal value As Object)

				' Nothing is stored as DBNull.Value so an explicit empty value sticks; storing
				' Nothing would make the next read replace it with the suggestion.
				If (value Is Nothing) Then
					myValue = DBNull.Value
				Else
					myValue = value
				End If

			End Set
		End Property

#Region "Implementation of IUniqueProperty"

		Public Sub OnUniquePropertyChanged(ByVal e As EventArgs) _
		Implements IUniqueProperty(Of String).OnUniquePropertyChanged
			' The key comes from the input field set once in the constructor, so change
			' notifications are refused with an exception.
			Throw New InvalidOperationException()
		End Sub

		Public Sub OnUniquePropertyChanging(ByVal e As UniquePropertyChangingEventArgs(Of String)) _
		Implements IUniqueProperty(Of String).OnUniquePropertyChanging
			Throw New InvalidOperationException()
		End Sub

		Public Event UniquePropertyChanged As EventHandler _
		Implements IUniqueProperty(Of String).UniquePropertyChanged
		Public Event UniquePropertyChanging As EventHandler(Of UniquePropertyChangingEventArgs(Of String)) _
		Implements IUniqueProperty(Of String).UniquePropertyChanging

		Public ReadOnly Property UniquePropertyValue() As String _
		Implements IUniqueProperty(Of String).UniquePropertyValue
			Get
				' This identifier is the unique key used by keyed collections such as
				' RuntimeParameterValueCollection.
				Return Me.myInputField.GetIdentifier
			End Get
		End Property

#End Region

	End Class

End Namespace
