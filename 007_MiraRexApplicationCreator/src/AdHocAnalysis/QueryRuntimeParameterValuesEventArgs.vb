Namespace AdHocAnalysis

	''' <summary>
	''' Holds event data for QueryRuntimeParameterValues events.
	''' </summary>
	''' <remarks></remarks>
	Public Class QueryRuntimeParameterValuesEventArgs
		Inherits EventArgs


		' Internals
		Private myRuntimeParameterValues As RuntimeParameterValueCollection


		''' <summary>
		''' Creates new event data for QueryRuntimeParameterValues events.
		''' </summary>
		''' <param name="runtimeParameterValues">The collection of <see cref="RuntimeParameterValue">runtime parameter values</see>
		''' that require actual input values by the user.</param>
		''' <remarks></remarks>
		Public Sub New(ByVal runtimeParameterValues As RuntimeParameterValueCollection)

			' An empty collection is rejected as well as Nothing, so handlers always get at least
			' one value to fill in.
			If (runtimeParameterValues Is Nothing) OrElse _
			 (runtimeParameterValues.Count = 0) Then _
			Throw New ArgumentNullException("runtimeParameterValues")

			' Kept by reference, so handlers that set values change the caller's collection.
			myRuntimeParameterValues = runtimeParameterValues

		End Sub


		''' <summary>
		''' The collection of <see cref="RuntimeParameterValue">runtime parameter values</see>
		''' that require actual input values by the user.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public ReadOnly Property RuntimeParameterValues() As RuntimeParameterValueCollection
			Get
				Return myRuntimeParameterValues
			End Get
		End Property

		''' <summary>
		''' You may set this to True to cancel this analysis.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property Cancel() As Boolean
			Get
				Return _Cancel
			End Get
			Set(ByVal Value As Boolean)
				_Cancel = Value
			End Set
		End Property
		''' <summary>
		''' Defaults to False, so the analysis runs unless a handler sets it.
		''' </summary>
		Private _Cancel As Boolean

	End Class

End Namespace
