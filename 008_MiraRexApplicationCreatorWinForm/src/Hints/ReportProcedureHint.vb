Option Explicit On
Option Strict On

Namespace Hints
''' <summary>
''' Applies to report procedures: the zoom mode a report is first shown with.
''' </summary>
Public Class ReportProcedureHint
	Inherits HintBase

	Private ReadOnly myZoomMode As Microsoft.Reporting.WinForms.ZoomMode

	''' <summary>
	''' The zoom mode is stored as given; out-of-range enum values are not checked.
	''' </summary>
	Public Sub New(ByVal zoomMode As Microsoft.Reporting.WinForms.ZoomMode)
		myZoomMode = zoomMode
	End Sub

	''' <summary>
	''' Any Procedure passes this check, so the hint can be attached to a procedure whether or not
	''' it is a report.
	''' </summary>
	Public Overrides Function IsApplicableToType(ByVal targetParent As IHintable) As Boolean
		Return TypeOf targetParent Is Procedure
	End Function

	Public ReadOnly Property ZoomMode() As Microsoft.Reporting.WinForms.ZoomMode
		Get
			Return myZoomMode
		End Get
	End Property

	''' <summary>
	''' Hides the base Find so callers get a typed result; the search is done by HintBase.Find, and
	''' CType casts what it returns.
	''' </summary>
	Public Shared Shadows Function Find(ByVal hints As HintBaseCollection) As ReportProcedureHint
		Return CType(HintBase.Find(hints, GetType(ReportProcedureHint)), ReportProcedureHint)
	End Function

End Class
End Namespace
