Imports System.Collections.ObjectModel
Imports MiraRex.Utilities.Collections

Namespace AdHocAnalysis

	''' <summary>
	''' A collection of <see cref="IRuntimeParameterCalculatorFactory">runtime parameter calculator factories</see>.
	''' </summary>
	''' <remarks></remarks>
	Public Class RuntimeParameterCalculatorFactoryCollection
		Inherits UniqueReferenceItemsCollection(Of IRuntimeParameterCalculatorFactory)


		''' <summary>
		''' Creates a new collection of runtime parameter calculator factories.
		''' </summary>
		''' <remarks></remarks>
		Public Sub New()
			' Nothing to add here
		End Sub

		''' <summary>
		''' Creates a new collection of runtime parameter calculator factories.
		''' </summary>
		''' <param name="autoRegisterStandardFactories">
		''' <p>If true the standard factories are automatically registered.</p>
		''' </param>
		''' <remarks></remarks>
		Public Sub New(ByVal autoRegisterStandardFactories As Boolean)

			' Without this flag, or with False, the collection starts empty and CreateCalculator
			' returns Nothing for every field until factories are added.
			If (autoRegisterStandardFactories) Then
				RegisterStandardFactories()
			End If

		End Sub


		''' <summary>
		''' Registers the standard implementations of the IRuntimeParameterCalculatorFactory interface.
		''' </summary>
		''' <remarks></remarks>
		Public Sub RegisterStandardFactories()

			' Registration order is lookup order, so the date factory is asked before the integer
			' factory.
			MyBase.Add(New DateRuntimeParameterCalculatorFactory)
			MyBase.Add(New IntegerRuntimeParameterCalculatorFactory)

		End Sub


		''' <summary>
		''' Creates a new <see cref="RuntimeParameterCalculatorBase">runtime parameter calculator</see> that
		''' offers suggestions for the use of a certain input field.
		''' </summary>
		''' <param name="inputField">The input field for which suggestions are wanted.</param>
		''' <returns>
		''' The new runtime parameter calculator or Nothing (VB)/null (C#) if no suitable runtime parameter
		''' calculator is available.
		''' </returns>
		''' <remarks></remarks>
		Public Function CreateCalculator(ByVal inputField As InputField) As RuntimeParameterCalculatorBase

			If (inputField Is Nothing) Then _
			Throw New ArgumentNullException("inputField")

			' The first factory that returns a calculator wins and later factories are not asked.
			' An empty collection falls through to Nothing.
			For Each factory As IRuntimeParameterCalculatorFactory In Me

				Dim calculator As RuntimeParameterCalculatorBase = factory.CreateCalculator(inputField)
				If (calculator IsNot Nothing) Then Return calculator

			Next

			Return Nothing
		End Function

	End Class

End Namespace
