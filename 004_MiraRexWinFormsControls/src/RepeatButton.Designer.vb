Partial Public Class RepeatButton
	Inherits System.Windows.Forms.Button

	Private components As System.ComponentModel.IContainer

#Region "Component Designer-Unterstützung"
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If components IsNot Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	Friend WithEvents TickTimer As System.Windows.Forms.Timer
	Friend WithEvents IntervalTimer As System.Windows.Forms.Timer
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.TickTimer = New System.Windows.Forms.Timer(Me.components)
		Me.IntervalTimer = New System.Windows.Forms.Timer(Me.components)
		'
		'TickTimer
		'
		Me.TickTimer.Interval = 512
		'
		'IntervalTimer
		'
		Me.IntervalTimer.Interval = 1000

	End Sub
#End Region

End Class
