' Layout hint for an EnumerationField that chooses how its values are shown, as a combo box or as
' radio buttons or buttons in various arrangements, plus an optional text for the empty choice.
' The parameterless constructor leaves Style at ComboBox, the first enum member.
Option Explicit On 
Option Strict On

Imports MiraRex.ApplicationCreator.FieldTypes

Namespace Hints
Public Class EnumerationFieldLayoutHint
	Inherits HintBase

#Region "Typedefs"
	Public Enum LayoutStyle
		ComboBox
		RadioButtonsVertical
		RadioButtonsHorizontalAutoSized
		RadioButtonsHorizontalEquallySized
		ButtonsHorizontalAutoSized
		ButtonsHorizontalEquallySized
	End Enum
#End Region

	Public Sub New()
	End Sub

	Public Sub New(ByVal style As LayoutStyle)
		myStyle = style
	End Sub

	'<include path='Hints/item[@name="NullText"]/doc/*' />
	Public Sub New(ByVal style As LayoutStyle, ByVal NullText As String)
		myStyle = style
		myNullText = NullText
	End Sub

	Public Overrides Function IsApplicableToType(ByVal targetParent As IHintable) As Boolean
		Return TypeOf targetParent Is EnumerationField
	End Function

	Private myStyle As LayoutStyle
	Public Property Style() As LayoutStyle
		Get
			Return myStyle
		End Get
		Set(ByVal Value As LayoutStyle)
			myStyle = Value
		End Set
	End Property

	'<include path='Hints/item[@name="NullText"]/doc/*' />
	Public ReadOnly Property HasNullText() As Boolean
		Get
			' Nothing and an empty string both count as no null text.
			Return (myNullText IsNot Nothing AndAlso myNullText.Length <> 0)
		End Get
	End Property

	'<include path='Hints/item[@name="NullText"]/doc/*' />
	Private myNullText As String

	'<include path='Hints/item[@name="NullText"]/doc/*' />
	Public Property NullText() As String
		Get
			' Never returns Nothing, so callers can use the result directly; HasNullText tells
			' whether any text was actually set.
			If myNullText Is Nothing Then
				Return String.Empty
			End If
			Return myNullText
		End Get
		Set(ByVal Value As String)
			myNullText = Value
		End Set
	End Property

	Public Shared Shadows Function Find(ByVal hints As HintBaseCollection) As EnumerationFieldLayoutHint
		' Shadows the base Find to return this hint type from a hint collection.
		Return CType(HintBase.Find(hints, GetType(EnumerationFieldLayoutHint)), EnumerationFieldLayoutHint)
	End Function

End Class
End Namespace
