Option Strict On
Option Explicit On

Namespace UpdateActions
	''' <summary>
	''' Eine Aktion, bei dem das Statement direkt ausgeführt wird.
	''' </summary>
	Public Class DirectSql
		Inherits UpdateActionBase

		''' <summary>
		''' Emitted exactly as given, with no escaping or splitting. Nothing is rejected, but an
		''' empty string is accepted.
		''' </summary>
		Private myStatement As String

		''' <summary>
		''' Constructor
		''' </summary>
		''' <param name="application">Anwendungsbeschreibung</param>
		''' <param name="statement">Direkt auszuführendes SQL-Statement.</param>
		Public Sub New(ByVal application As ApplicationDescription, ByVal statement As String)
			MyBase.New(application)
			If statement Is Nothing Then Throw New ArgumentNullException("statement")

			Me.myStatement = statement
		End Sub

		Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String
			Return Me.myStatement
		End Function

	End Class
End Namespace
