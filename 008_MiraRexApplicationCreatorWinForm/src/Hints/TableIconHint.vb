' Hint that attaches an icon to a Table or a task pane item and offers it as a bitmap.
' IconAsBitmap converts the icon on first use and caches the result. The Icon setter disposes that
' cached bitmap, so the next read builds one from the new icon.
Option Explicit On 
Option Strict On

Namespace Hints
Public Class TableIconHint
	Inherits HintBase

#Region "Construction"
	'<include path='Hints/item[@name="TableIconHint"]/doc/*' />
	Public Sub New(ByVal icon As System.Drawing.Icon)
		If icon Is Nothing Then _
			Throw New ArgumentNullException("icon")
		myIcon = icon
	End Sub
#End Region

	Public Overrides Function IsApplicableToType(ByVal targetParent As IHintable) As Boolean
		Return TypeOf targetParent Is Table OrElse _
			TypeOf targetParent Is TaskPane.ItemBase
	End Function

	Private myIcon As System.Drawing.Icon
	Public Property Icon() As System.Drawing.Icon
		Get
			Return myIcon
		End Get
		Set(ByVal Value As System.Drawing.Icon)
			If Value Is Nothing Then _
				Throw New ArgumentNullException("Icon")
			myIcon = Value
			' A bitmap handed out earlier is disposed here, so callers should not keep it across
			' an Icon change.
			If myIconAsImage IsNot Nothing Then
				myIconAsImage.Dispose()
				myIconAsImage = Nothing
			End If
		End Set
	End Property

	Private myIconAsImage As System.Drawing.Bitmap
	Public ReadOnly Property IconAsBitmap() As System.Drawing.Bitmap
		Get
			If Icon Is Nothing Then
				Return Nothing
			End If
			If myIconAsImage Is Nothing Then
				myIconAsImage = Icon.ToBitmap()
			End If
			Return myIconAsImage
		End Get
	End Property

	Public Shared Shadows Function Find(ByVal hints As HintBaseCollection) As TableIconHint
		Return CType(HintBase.Find(hints, GetType(TableIconHint)), TableIconHint)
	End Function

End Class
End Namespace
