' Hint for a Table that holds a display-line count from MinDisplayLines to MaxDisplayLines, 1 to
' 1000 inclusive, defaulting to 1. Both the constructor and the property setter go through
' SetDisplayLinesInternal, which is protected so StringFieldLayoutHint can reuse the same check.
Option Explicit On 
Option Strict On

Namespace Hints
Public Class BigTableReferenceDisplayLinesHint
	Inherits HintBase

#Region "Construction"
	'<include path='Hints/item[@name="BigTableReferenceDisplayLinesHint"]/doc/*' />
	Public Sub New()
	End Sub

	'<include path='Hints/item[@name="BigTableReferenceDisplayLinesHint"]/doc/*' />
	Public Sub New(ByVal displayLines As Integer)
		SetDisplayLinesInternal(displayLines)
	End Sub
#End Region

	Public Overrides Function IsApplicableToType(ByVal targetParent As IHintable) As Boolean
		Return TypeOf targetParent Is Table
	End Function

#Region "DisplayLines"
	Public Const MinDisplayLines As Integer = 1
	Public Const MaxDisplayLines As Integer = 1000

	Private myDisplayLines As Integer = MinDisplayLines

	''' <summary>
	''' Every write of myDisplayLines passes through here; 0 or 1001 throws and leaves the old value
	''' in place.
	''' </summary>
	Protected Sub SetDisplayLinesInternal(ByVal displayLines As Integer)
		If displayLines < BigTableReferenceDisplayLinesHint.MinDisplayLines _
			Or displayLines > BigTableReferenceDisplayLinesHint.MaxDisplayLines Then _
			Throw New ArgumentOutOfRangeException("DisplayLines muss zwischen 1 und 1000 liegen.")
		myDisplayLines = displayLines
	End Sub

	'<include path='Hints/item[@name="BigTableReferenceDisplayLinesHint"]/doc/*' />
	Public Property DisplayLines() As Integer
		Get
			Return myDisplayLines
		End Get
		Set(ByVal Value As Integer)
			SetDisplayLinesInternal(Value)
		End Set
	End Property
#End Region

	Public Shared Shadows Function Find(ByVal hints As HintBaseCollection) As BigTableReferenceDisplayLinesHint
		' Shadows the base Find so callers get this hint type back without casting it themselves.
		Return CType(HintBase.Find(hints, GetType(BigTableReferenceDisplayLinesHint)), BigTableReferenceDisplayLinesHint)
	End Function

End Class
End Namespace
