''' <summary>
''' Makes a button that keeps raising Click while the mouse is held on it, getting faster over time.
''' MouseDown raises one Click at once and starts two timers: TickTimer raises Click on each tick,
''' and IntervalTimer halves TickTimer's interval on each of its ticks until it reaches MinInterval.
''' Releasing the mouse, leaving the button, disabling it or hiding it stops both timers and clears
''' the active flag. The suppressClick flag drops the base button's own Click after a press, so a
''' press yields only the clicks raised here.
''' </summary>
Public Class RepeatButton
    Inherits System.Windows.Forms.Button

    ''' <summary>
    ''' Starting TickTimer interval at each start; IntervalTimer then halves it through 128, 64, 32,
    ''' 16 and 8 down to 4.
    ''' </summary>
    Private Const StartInterval As Integer = 256
    Private Const MinInterval As Integer = 4
    
    Private active As Boolean
    Private suppressClick As Boolean

#Region " Constructor "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#End Region

#Region " Private utility methods "

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Mobility", "CA1601:DoNotUseTimersThatPreventPowerStateChanges")> _
    Private Sub EnableTimers()
        TickTimer.Interval = StartInterval
        TickTimer.Enabled = True
        IntervalTimer.Enabled = True
    End Sub

    Private Sub DisableTimers()
        TickTimer.Enabled = False
        IntervalTimer.Enabled = False
    End Sub

    Private Sub StopProcessing()
        DisableTimers()
        active = False
    End Sub

#End Region

#Region " Private event handlers "

    Private Sub RaiseClick()
        MyBase.OnClick(EventArgs.Empty)
        ' Set after every Click raised here, so that the next Click the base button raises by
        ' itself is dropped in OnClick.
        suppressClick = True
    End Sub

    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        If suppressClick Then
            suppressClick = False
        Else
            MyBase.OnClick(e)
        End If
    End Sub

    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
        MyBase.OnEnabledChanged(e)
        If Not Enabled Then
            StopProcessing()
        End If
    End Sub

    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
        MyBase.OnVisibleChanged(e)
        If Not Visible Then
            StopProcessing()
        End If
    End Sub

    Private Sub RepeatButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        EnableTimers()
        active = True
        RaiseClick()
    End Sub

    Private Sub RepeatButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter
        If active Then
            EnableTimers()
        End If
    End Sub

    Private Sub RepeatButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave
        StopProcessing()
    End Sub

    Private Sub RepeatButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        StopProcessing()
        ' The base button raises Click, if at all, before MouseUp, so nothing is pending now.
        suppressClick = False
    End Sub

    Private Sub TickTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TickTimer.Tick
        RaiseClick()
    End Sub

    Private Sub IntervalTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles IntervalTimer.Tick
        ' Halving stops at the floor: 8 becomes 4, and 4 fails this test, so the interval never
        ' drops below MinInterval.
        If TickTimer.Interval > MinInterval Then
            TickTimer.Interval \= 2
        End If
    End Sub

#End Region

End Class
