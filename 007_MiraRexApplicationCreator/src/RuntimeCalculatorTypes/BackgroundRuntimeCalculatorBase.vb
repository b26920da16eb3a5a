Option Strict On
Option Explicit On

#Region "Usings"
Imports System.Threading.Tasks
Imports MiraRex.Utilities
#End Region

Namespace RuntimeCalculatorTypes
	''' <summary>
	''' Base class for runtime calculators thats actually do their calculating on a background thread.
	''' </summary>
	Public MustInherit Class BackgroundRuntimeCalculatorBase(Of TResult)
		Inherits RuntimeCalculatorBase

#Region "Fields"
		''' <summary>
		''' Contains for each <see cref="DataAccessor"/> the last invoked 
		''' <see cref="RuntimeCalculatorInvocationArgs"/>.
		''' </summary>
		Private myLastInvokedArgsByAccessor As New Dictionary(Of DataAccessor, RuntimeCalculatorInvocationArgs)
#End Region

#Region "Constructors"

		''' <summary>
		''' Creates a new <see cref="BackgroundRuntimeCalculatorBase(Of TResult)"/>.
		''' </summary>
		''' <param name="invocations">
		'''		Specifies the events when this calculator listens to be invoked. Must not be
		'''		<see cref="RuntimeCalculatorInvocations.None">RuntimeCalculatorInvocations.None</see>.
		''' </param>
		''' <exception cref="ArgumentException">
		'''		<paramref name="invocations"/> is
		'''		<see cref="RuntimeCalculatorInvocations.None">RuntimeCalculatorInvocations.None</see>.
		''' </exception>
		Protected Sub New(ByVal invocations As RuntimeCalculatorInvocations)
			' Results are tracked per DataAccessor, and only the result of the latest Invoke for
			' that accessor is used.
			MyBase.New(invocations)
		End Sub

#End Region

#Region "Properties"

		''' <summary>
		''' Gets if the calculation runs on a background thread.
		''' </summary>
		''' <value>True or False.</value>
		''' <remarks>
		''' The calculation runs on a background thread if a synchronisation context is present,
		''' otherwise it runs on the calling thread.
		''' </remarks>
		Public ReadOnly Property WillRunOnBackground() As Boolean
			Get
				' This is the same test that Invoke uses to choose between a background thread and
				' the calling thread.
				Try
					' If no synchronisation context is present, FromCurrentSynchronizationContext throws an exception.
					TaskScheduler.FromCurrentSynchronizationContext()
					Return True
				Catch ex As InvalidOperationException
					Return False
				End Try
			End Get
		End Property

#End Region

#Region "Protected Methods"

		''' <summary>
		''' Invokes the calculator on a background thread and invokes 
		''' <see cref="ProcessResult"/> or <see cref="ProcessException"/> when
		''' the result is calculated.
		''' </summary>
		''' <remarks>
		''' This method checks if a syncronization context is present. If so, 
		''' it calculates the result on a background thread and handles completion on the UI thread.
		''' If no synchronisation context is present, it does not run on a background thread.
		''' </remarks>
		<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
		Public Overrides Sub Invoke(ByVal args As RuntimeCalculatorInvocationArgs)
			' Update myLastInvokedArgs so the results of other (now outdated) invocations are ignored.
			Me.myLastInvokedArgsByAccessor(args.Accessor) = args

			' Stays Nothing when there is no synchronization context, which selects the
			' synchronous path below.
			Dim sscForCalculation As TaskScheduler = Nothing
			' Check if a synchronisation context is present. If so, use a background thread.
			Try
				' This scheduler is used only for the continuation, so FilterResult and
				' FilterException run through the caller's context. GetResultOnBackgroundThread
				' itself is started by Task.Factory.StartNew.
				sscForCalculation = TaskScheduler.FromCurrentSynchronizationContext()
			Catch ex As InvalidOperationException
				' No synchronisation context is present. Calculate result on calling thread.
			End Try

			' Here the calculation and the processing both finish within this call, so no later
			' invocation can overtake it, and the result is processed directly without the
			' staleness check.
			If sscForCalculation Is Nothing Then
				' Calculate result on calling thread.
				Dim success As Boolean
				Dim result As TResult
				Try
					result = Me.GetResultOnBackgroundThread(args)
					success = True
				Catch ex As Exception
					Me.ProcessException(args, ex)
				End Try
				' ProcessResult is called outside the Try, so its own exceptions go to the caller
				' and are not routed to ProcessException.
				If success Then
					Me.ProcessResult(args, result)
				End If
			Else
				' Calculate result on background thread and process result on UI thread.
				Task.Factory.StartNew(Function() _
															Me.GetResultOnBackgroundThread(args)
												 ).ContinueWith(Sub(completedTask As System.Threading.Tasks.Task(Of TResult))
																					' Exception must be checked before Result is read,
																					' because reading Result on a faulted task throws.
																					' The exception passed on is the task's
																					' AggregateException, not the inner exception.
																					If completedTask.Exception Is Nothing Then
																						Me.FilterResult(args, completedTask.Result)
																					Else
																						Me.FilterException(args, completedTask.Exception)
																					End If
																				End Sub, sscForCalculation)
			End If
		End Sub

		''' <summary>
		''' Does the actual calculation of the result.
		''' </summary>
		''' <param name="args">The arguments of the invocation.</param>
		''' <returns>The result of the calculation.</returns>
		''' <remarks>
		''' This method is invoked within a background thread. It must not access the
		''' user interface directly.
		''' </remarks>
		Protected MustOverride Function GetResultOnBackgroundThread(ByVal args As RuntimeCalculatorInvocationArgs) As TResult

		''' <summary>
		''' Makes something usefule with the result of the calculation.
		''' </summary>
		''' <param name="args">The arguments of the invocation.</param>
		''' <param name="result">The result of the calculation.</param>
		''' <remarks>
		''' This method is invoked on the UI thread. It can access the user interface directly.
		''' </remarks>
		Protected MustOverride Sub ProcessResult(ByVal args As RuntimeCalculatorInvocationArgs, ByVal result As TResult)

#End Region

#Region "Private Methods"

		''' <summary>
		''' Checks the result of a calculation wheter it is valid, i.e. if it is from the last
		''' invocation for the given accessor.
		''' </summary>
		''' <param name="args">The arguments of the invocation.</param>
		''' <returns>
		'''		True if <paramref name="args"/> are the last invocation arguments for the accessor
		'''		in <paramref name="args"/>. In this case, the accessor is removed from 
		'''		<see cref="myLastInvokedArgsByAccessor"/>. Otherwise, it returns False.
		''' </returns>
		Private Function IsResultValid(ByVal args As RuntimeCalculatorInvocationArgs) As Boolean
			' Is compares references, so only the exact args object from the latest Invoke for
			' this accessor passes. Removing the entry makes a second completion with the same
			' args fail this test.
			If Me.myLastInvokedArgsByAccessor.ContainsKey(args.Accessor) _
					AndAlso Me.myLastInvokedArgsByAccessor(args.Accessor) Is args Then
				' The result can be processed. Remove the accessor from myLastInvokedArgs
				' to prevent duplicate processing.
				Me.myLastInvokedArgsByAccessor.Remove(args.Accessor)
				Return True
			Else
				' The result is outdated. Ignore it.
				Return False
			End If
		End Function

		''' <summary>
		''' Processes a sucessful calculation, if it is still valid.
		''' </summary>
		''' <param name="args">The arguments of the invocation.</param>
		''' <param name="result">The result that was calculated.</param>
		''' <remarks>
		''' <see cref="IsResultValid"/> determines if the calculation is still valid.
		''' </remarks>
		<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
		Private Sub FilterResult(ByVal args As RuntimeCalculatorInvocationArgs, ByVal result As TResult)
			If Me.IsResultValid(args) Then
				' This runs in a continuation that nobody observes, so a failure while processing
				' the result is logged and handled here.
				Try
					Me.ProcessResult(args, result)
				Catch ex As Exception
					Logging.Log(ex)
					Me.ProcessException(args, ex)
				End Try
			End If
		End Sub

		''' <summary>
		''' Processes a failed calculation, if it is still valid.
		''' </summary>
		''' <param name="args">The arguments of the invocation.</param>
		''' <param name="ex">The exception that occured.</param>
		''' <remarks>
		''' <see cref="IsResultValid"/> determines if the calculation is still valid.
		''' </remarks>
		Private Sub FilterException(ByVal args As RuntimeCalculatorInvocationArgs, ByVal ex As Exception)
			' Every background failure is logged, even when a newer invocation has made this one
			' outdated.
			Logging.Log(ex)
			If Me.IsResultValid(args) Then
				Me.ProcessException(args, ex)
			End If
		End Sub

		''' <summary>
		''' Does something useful with the exception that ocurred within 
		''' <see cref="GetResultOnBackgroundThread"/>.
		''' </summary>
		''' <param name="args">The arguments of the invocation.</param>
		''' <param name="ex">The exception that ocurred.</param>
		''' <remarks>
		''' This method is invoked on the UI thread. It can access the user interface directly.
		''' </remarks>
		Protected Overridable Sub ProcessException(ByVal args As RuntimeCalculatorInvocationArgs, ByVal ex As Exception)
			' By default a failure clears all output values. Overrides can replace this.
			Me.ResetOutputFieldValues(args.Accessor)
		End Sub

#End Region
	End Class
End Namespace
