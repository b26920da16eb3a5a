''' <summary>
''' Module members are shared, so every caller in the AppDomain uses one target list. It starts
''' with one EventLogLoggingTarget.
''' </summary>
Public Module Logging

	Public Class LoggingTargetCollection
		Inherits System.Collections.ObjectModel.Collection(Of ILoggingTarget)

		''' <summary>
		''' Creates a new instance of the collection.
		''' </summary>
		Public Sub New()
			MyBase.New()
		End Sub

		''' <summary>
		''' Creates a new instance of the collection.
		''' </summary>
		''' <param name="includeEventLogLoggingTarget">
		''' True in case the collection will contain an instance of <c>EventLogLoggingTarget</c>.
		''' </param>
		Public Sub New(ByVal includeEventLogLoggingTarget As Boolean)
			MyBase.New()
			If includeEventLogLoggingTarget Then Add(New EventLogLoggingTarget())
		End Sub

	End Class

	''' <summary>
	''' The list of logging targets.
	''' </summary>
	Private myLoggingTargets As New LoggingTargetCollection(True)

	''' <summary>
	''' Returns the list of logging targets.
	''' </summary>
	Public ReadOnly Property LoggingTargets() As LoggingTargetCollection
		Get
			Return myLoggingTargets
		End Get
	End Property

	''' <summary>
	''' Passes the supplied exception to all registered logging targets.
	''' </summary>
	''' <param name="ex">
	''' Represents the errors that occur during application execution.
	''' </param>
	<System.Diagnostics.CodeAnalysis.SuppressMessage( _
			"Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
	Public Sub Log(ByVal ex As Exception)
		' Only the calls to the targets are inside the Try. A target that changes the
		' collection while Log is running breaks this enumeration outside it.
		For Each loggingTarget As ILoggingTarget In myLoggingTargets
			Try
				' An exception from one target is swallowed so later targets still run. The
				' logged exception is never rethrown.
				loggingTarget.Log(ex)
			Catch
				'' Catch all exceptions here in order that erroneous
				'' logging targets do not spawn exceptions for subsequent
				'' logging targets.
			End Try
		Next
	End Sub

End Module
