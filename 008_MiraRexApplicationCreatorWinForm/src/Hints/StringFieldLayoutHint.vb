' Layout hint for string and data-change-request fields. It covers line count, return and tab
' handling, casing, password style, alignment, word wrap, fixed font, font scaling and maximal
' height. DisplayLines and its 1 to 1000 check come from BigTableReferenceDisplayLinesHint, and
' this class overrides that base's applicability test. Password style is a preset: turning it on
' resets the multi-line and casing settings, but each of them can still be changed afterwards.
Option Explicit On 
Option Strict On

Imports MiraRex.ApplicationCreator.FieldTypes

Namespace Hints
Public Class StringFieldLayoutHint
	Inherits BigTableReferenceDisplayLinesHint

#Region "Construction"
	Public Sub New()
	End Sub

	Public Sub New(ByVal passwordStyle As Boolean)
		' Writes the field directly, without the reset in the setter; at construction the affected
		' settings already hold the reset values of single line, no wrap and Normal casing.
		myPasswordStyle = passwordStyle
	End Sub

	'<include path='Hints/item[@name="StringFieldLayoutHint2"]/doc/*' />
	Public Sub New(ByVal displayLines As Integer, ByVal acceptsReturn As Boolean, ByVal acceptsTab As Boolean, ByVal wordWrap As Boolean)
		' Uses the inherited check, so a line count outside 1 to 1000 throws before any other
		' field is set.
		SetDisplayLinesInternal(displayLines)
		myAcceptsReturn = acceptsReturn
		myAcceptsTab = acceptsTab
		myWordWrap = wordWrap
	End Sub

	''' <summary>Wraps words, as a multi-line TextBox does by default.</summary>
	Public Sub New(ByVal displayLines As Integer, ByVal acceptsReturn As Boolean, ByVal acceptsTab As Boolean)
		Me.New(displayLines, acceptsReturn, acceptsTab, True)
	End Sub

	'<include path='Hints/item[@name="StringFieldLayoutHint3"]/doc/*' />
	Public Sub New(ByVal characterCasing As CharacterCasing)
		myCharacterCasing = characterCasing
	End Sub
#End Region

	Public Overrides Function IsApplicableToType(ByVal targetParent As IHintable) As Boolean
		' Replaces the base test, so this hint no longer applies to Table.
		Return (TypeOf targetParent Is StringField OrElse _
			TypeOf targetParent Is DataChangeRequestField)
	End Function

#Region "ReturnMode"
	Private myAcceptsReturn As Boolean

	'<include path='Hints/item[@name="StringFieldLayoutHint2"]/doc/*' />
	Public Property AcceptsReturn() As Boolean
		Get
			Return myAcceptsReturn
		End Get
		Set(ByVal Value As Boolean)
			myAcceptsReturn = Value
		End Set
	End Property
#End Region

#Region "TabMode"
	Private myAcceptsTab As Boolean

	'<include path='Hints/item[@name="StringFieldLayoutHint2"]/doc/*' />
	Public Property AcceptsTab() As Boolean
		Get
			Return myAcceptsTab
		End Get
		Set(ByVal Value As Boolean)
			myAcceptsTab = Value
		End Set
	End Property
#End Region

#Region "CharacterCasing"
	Private myCharacterCasing As CharacterCasing

	'<include path='Hints/item[@name="StringFieldLayoutHint3"]/doc/*' />
	Public Property CharacterCasing() As CharacterCasing
		Get
			Return myCharacterCasing
		End Get
		Set(ByVal Value As CharacterCasing)
			myCharacterCasing = Value
		End Set
	End Property
#End Region

#Region "Password Style"
	Private myPasswordStyle As Boolean
	Public Property PasswordStyle() As Boolean
		Get
			Return myPasswordStyle
		End Get
		Set(ByVal Value As Boolean)
			myPasswordStyle = Value
			' Only switching on resets anything; setting False restores nothing, and a later
			' AcceptsReturn = True, for example, is kept while PasswordStyle stays True.
			If myPasswordStyle Then
				myAcceptsReturn = False
				myAcceptsTab = False
				myCharacterCasing = System.Windows.Forms.CharacterCasing.Normal
				SetDisplayLinesInternal(1)
				myWordWrap = False
			End If
		End Set
	End Property
#End Region

	Private myTextAlign As System.Windows.Forms.HorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Left
	Public Property TextAlign() As System.Windows.Forms.HorizontalAlignment
		Get
			Return myTextAlign
		End Get
		Set(ByVal Value As System.Windows.Forms.HorizontalAlignment)
			myTextAlign = Value
		End Set
	End Property

#Region "WordWrap"
	''' <summary>
	''' Stays False unless set, so only the three-argument constructor turns wrapping on by default.
	''' </summary>
	Private myWordWrap As Boolean

	'<include path='Hints/item[@name="StringFieldLayoutHint2"]/doc/*' />
	Public Property WordWrap() As Boolean
		Get
			Return myWordWrap
		End Get
		Set(ByVal Value As Boolean)
			myWordWrap = Value
		End Set
	End Property
#End Region

	Public Property UseFixedFont() As Boolean

	Private myFontScaleFactor As Double = 1
	Public Property FontScaleFactor() As Double
		Get
			Return myFontScaleFactor
		End Get
		Set(ByVal value As Double)
			' Bounds are exclusive: 0 and 100 throw, while 0.5 or 1.5 are accepted; the default is
			' 1.
			If value <= 0.0 OrElse value >= 100.0 Then _
				Throw New MiraRex.Utilities.PropertyOutOfRangeException("FontScaleFactor must be greater than 0.0 and smaller than 100.0.", "FontScaleFactor")
			myFontScaleFactor = value
		End Set
	End Property

	Public Property UseMaximalHeight() As Boolean

	Public Shared Shadows Function Find(ByVal hints As HintBaseCollection) As StringFieldLayoutHint
		Return CType(HintBase.Find(hints, GetType(StringFieldLayoutHint)), StringFieldLayoutHint)
	End Function

End Class
End Namespace
