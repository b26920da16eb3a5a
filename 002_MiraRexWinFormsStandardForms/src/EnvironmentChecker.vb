Option Explicit On
Option Strict On

''' <summary>
''' Facts about the environment the forms run in.
''' </summary>
Public NotInheritable Class EnvironmentChecker

	Private Sub New()
	End Sub

	''' <summary>
	''' True when controls are drawn with the themed visual styles of the system.
	''' </summary>
	Public Shared ReadOnly Property UseVisualStyles() As Boolean
		Get
			Return Application.RenderWithVisualStyles
		End Get
	End Property
End Class
