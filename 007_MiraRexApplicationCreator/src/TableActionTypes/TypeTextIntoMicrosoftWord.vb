' Action that types its builder's text into a running Microsoft Word instance through
' MicrosoftWordTextTyper, disposing the typer afterwards.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Globalization

Imports MiraRex.Utilities

Namespace TableActionTypes
	Public Class TypeTextIntoMicrosoftWord
		Inherits TextBuildingTableActionBase

		Public Sub New(ByVal name As String, ByVal builder As TextBuildingTableActionBase.ITextBuilder)
			MyBase.New(name, builder)
		End Sub

		<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
		Public Overrides Sub Action(ByVal args As TableActionArgs)
			Try
				Using typer As New MicrosoftWordTextTyper
					typer.TypeText(Me.Builder.BuildText(args))
				End Using
			Catch exc As Exception
				Dim message As String = String.Format( _
					CultureInfo.CurrentCulture, "Bitte stellen Sie sicher, dass Microsoft Word bereits gestartet und ein passendes Dokument geladen ist, und versuchen Sie es noch einmal.{0}{0}({1})", Environment.NewLine, exc.Message)
				If args.Accessor IsNot Nothing Then args.Accessor.DisplayMessage(message, False)
			End Try
		End Sub
	End Class
End Namespace
