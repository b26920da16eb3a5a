Option Explicit On
Option Strict On

''' <summary>
''' Base form that draws its buttons in the system's visual style and scales forms and controls
''' by the user's scaling factor.
''' </summary>
Public Class VisualStyleForm : Inherits Form

	Private Shared myFormScalingFactor As Single = 1.0!

	''' <summary>
	''' The user's scaling factor for forms, controls and fonts; 1 leaves them as designed.
	''' </summary>
	Public Shared Property FormScalingFactor() As Single
		Get
			Return myFormScalingFactor
		End Get
		Set(ByVal value As Single)
			myFormScalingFactor = value
		End Set
	End Property

	''' <summary>
	''' Scales a value in pixels by FormScalingFactor.
	''' </summary>
	Public Shared Function ScaleForUser(ByVal value As Integer) As Integer
		Return CInt(value * FormScalingFactor)
	End Function

	''' <summary>
	''' Scales only the size of a control, not its location, children or font.
	''' </summary>
	Public Shared Sub ScaleSizeForUser(ByVal control As Control)
		control.Size = New Size(ScaleForUser(control.Width), ScaleForUser(control.Height))
	End Sub

	''' <summary>
	''' Scales the font of a control by FormScalingFactor. With includeChildControls, children
	''' with a font of their own are scaled too; the others follow the parent's font.
	''' </summary>
	Public Shared Sub ScaleFonts(ByVal control As Control, ByVal includeChildControls As Boolean)
		If FormScalingFactor = 1.0! Then Return
		Dim oldFont As Font = control.Font
		control.Font = New Font(oldFont.FontFamily, oldFont.Size * FormScalingFactor, oldFont.Style, oldFont.Unit, oldFont.GdiCharSet)
		If includeChildControls Then
			For Each child As Control In control.Controls
				If Not child.Font.Equals(control.Font) Then ScaleFonts(child, True)
			Next
		End If
	End Sub

	''' <summary>
	''' Scales a control with its children and its font by FormScalingFactor.
	''' </summary>
	Public Shared Sub ScaleControlToScaleFactor(ByVal control As Control)
		If FormScalingFactor = 1.0! Then Return
		control.Scale(New SizeF(FormScalingFactor, FormScalingFactor))
		ScaleFonts(control, True)
	End Sub

	''' <summary>
	''' Scales this form with all its controls by FormScalingFactor; called after InitializeComponent.
	''' </summary>
	Public Sub ScaleFormToScaleFactor()
		ScaleControlToScaleFactor(Me)
	End Sub

	''' <summary>
	''' Gives the controls that a derived form adds unique mnemonics; a search still running is
	''' aborted when the form closes.
	''' </summary>
	Public ReadOnly Property ShortcutGenerator() As New ShortcutGenerator

	Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
		ShortcutGenerator.AbortFindingShortcuts()
		MyBase.OnFormClosed(e)
	End Sub

	''' <summary>
	''' With visual styles, buttons, labels and group boxes of the standard style are drawn by the
	''' system, unless the form implements IInhibitFlatStyleChanges and inhibits it.
	''' </summary>
	Protected Overrides Sub OnLoad(ByVal e As EventArgs)
		Dim inhibitor As IInhibitFlatStyleChanges = TryCast(Me, IInhibitFlatStyleChanges)
		If EnvironmentChecker.UseVisualStyles AndAlso (inhibitor Is Nothing OrElse Not inhibitor.InhibitFlatStyleChanges) Then
			SetSystemFlatStyle(Me)
		End If
		MyBase.OnLoad(e)
	End Sub

	Private Shared Sub SetSystemFlatStyle(ByVal parent As Control)
		For Each child As Control In parent.Controls
			If TypeOf child Is ButtonBase AndAlso CType(child, ButtonBase).FlatStyle = FlatStyle.Standard AndAlso CType(child, ButtonBase).Image Is Nothing Then
				CType(child, ButtonBase).FlatStyle = FlatStyle.System
			ElseIf TypeOf child Is Label AndAlso CType(child, Label).FlatStyle = FlatStyle.Standard AndAlso CType(child, Label).Image Is Nothing Then
				CType(child, Label).FlatStyle = FlatStyle.System
			ElseIf TypeOf child Is GroupBox AndAlso CType(child, GroupBox).FlatStyle = FlatStyle.Standard Then
				CType(child, GroupBox).FlatStyle = FlatStyle.System
			End If
			SetSystemFlatStyle(child)
		Next
	End Sub
End Class
