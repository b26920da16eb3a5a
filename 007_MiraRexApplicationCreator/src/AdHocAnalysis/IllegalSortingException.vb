Namespace AdHocAnalysis

	''' <summary>
	''' Represents exceptions regarding the isnsertion of <see cref="RuntimeParameterValue">runtime parameter values</see> into
	''' <see cref="RuntimeParameterValueCollection">runtime parameter value collections</see>.
	''' </summary>
	''' <remarks></remarks>
	<Serializable()> Public Class IllegalSortingException
		Inherits System.Exception


		''' <summary>
		''' Creates a new exception that holds information regarding runtime parameter value requirements that are
		''' not met.
		''' </summary>
		''' <remarks></remarks>
		Public Sub New()
			' These constructors let callers raise the exception with or without a message and an
			' inner exception.
			MyBase.New()
		End Sub


		''' <summary>
		''' Creates a new exception that holds information regarding runtime parameter value requirements that are
		''' not met.
		''' </summary>
		''' <param name="message">The exception's message.</param>
		''' <remarks></remarks>
		Public Sub New(ByVal message As String)
			MyBase.New(message)
		End Sub


		''' <summary>
		''' Creates a new exception that holds information regarding runtime parameter value requirements that are
		''' not met.
		''' </summary>
		''' <param name="message">The exception's message.</param>
		''' <param name="inner">The inner exception.</param>
		''' <remarks></remarks>
		Public Sub New(ByVal message As String, ByVal inner As Exception)
			MyBase.New(message, inner)
		End Sub


		''' <summary>
		''' Creates a new exception that holds information regarding runtime parameter value requirements that are
		''' not met.
		''' </summary>
		''' <param name="info">The SerializationInfo that holds the serialized object data about the exception being thrown.</param>
		''' <param name="context">The StreamingContext that contains contextual information about the source or destination.</param>
		''' <remarks></remarks>
		Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			' Needed because the class is marked Serializable. The runtime calls this constructor
			' to rebuild the exception from serialized data, e.g. when it crosses an application
			' domain boundary.
			MyBase.New(info, context)
		End Sub


	End Class


End Namespace
