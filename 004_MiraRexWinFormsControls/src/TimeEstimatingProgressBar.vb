' Progress display that drives a progress bar and remaining-time, finish-time and elapsed-time
' labels from a RemainingTimeEstimater. The bar's Maximum and Value hold the item counts, and each
' item setter recomputes CompletionRatio, whose setter refreshes the labels. Start begins
' estimation and enables both timers; Finish forces full completion and shows the total duration.
' Text set directly wins over a pending TextDelayedDisplay, which a timer applies later.
Imports MiraRex.Utilities

Partial Public Class TimeEstimatingProgressBar

    Private myEstimater As RemainingTimeEstimater = New RemainingTimeEstimater
    ''' <summary>
    ''' Always kept within 0 to 1 by the CompletionRatio setter.
    ''' </summary>
    Private myCompletionRatio As Single

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private Sub UpdateControls()
        ' Rescales the ratio to bar units, e.g. ratio 0.25 with 200 total items sets Value 50.
        CProgressBar.Value = CInt(TotalWorkItems * CompletionRatio)

        Dim remainingTime = myEstimater.RemainingTimeText(CompletionRatio)
        ' An empty estimate shows placeholder text and clears the finish time.
        If remainingTime.Length = 0 Then
            CRemainingTime.Text = "Restlaufzeit wird geschätzt..."
            CFinishTime.Text = String.Empty
        Else
            CRemainingTime.Text = "Geschätzte Restlaufzeit: " + remainingTime
            remainingTime = myEstimater.FinishTimeText(CompletionRatio)
            If remainingTime.Length = 0 Then
                CFinishTime.Text = String.Empty
            Else
                CFinishTime.Text = "(fertig bis " + remainingTime + ")"
            End If
        End If
    End Sub

    Private Sub ComputeCompletionRatio()
        ' Zero total gives 0 instead of dividing by zero; otherwise e.g. 50 of 200 gives 0.25.
        If TotalWorkItems = 0 Then
            CompletionRatio = 0.0F
        ElseIf FinishedWorkItems > TotalWorkItems Then
            CompletionRatio = 1.0F
        Else
            CompletionRatio = CSng(FinishedWorkItems) / CSng(TotalWorkItems)
        End If
    End Sub

    Private myTextDelayedDisplay As String = String.Empty

    ''' <summary>
    ''' Each tick moves pending delayed text into Text, which also clears it, then clears the
    ''' pending value.
    ''' </summary>
    Private Sub CDelayedTextTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles CDelayedTextTimer.Elapsed
        If TextDelayedDisplay.Length > 0 Then
            Text = TextDelayedDisplay
            TextDelayedDisplay = String.Empty
        End If
    End Sub

    Private Sub CElapsedTimeTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles CElapsedTimeTimer.Tick
        CElapsedTime.Text = myEstimater.ElapsedTimeText
    End Sub

    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            CCurrentAction.Text = Value
            MyBase.Text = Value
            ' Direct assignment discards any pending delayed text so it cannot overwrite this
            ' value.
            myTextDelayedDisplay = String.Empty
        End Set
    End Property

    Property TextDelayedDisplay() As String
        Get
            Return myTextDelayedDisplay
        End Get
        Set
            ' Null is stored as empty so the Length check on each timer tick cannot fail.
            If Value Is Nothing Then
                myTextDelayedDisplay = String.Empty
            Else
                myTextDelayedDisplay = Value
            End If
        End Set
    End Property

    Public Property CompletionRatio() As Single
        Get
            Return myCompletionRatio
        End Get
        Set
            ' Out-of-range values are clamped rather than rejected, and every assignment refreshes
            ' the display.
            If Value < 0.0 Then
                myCompletionRatio = 0.0F
            ElseIf Value > 1.0 Then
                myCompletionRatio = 1.0F
            Else
                myCompletionRatio = Value
            End If
            UpdateControls()
        End Set
    End Property

    Public Property TotalWorkItems() As Integer
        Get
            ' The item count lives in the bar's Maximum, with no separate field.
            Return CProgressBar.Maximum
        End Get
        Set
            If Value < 0 Then
                Throw New ArgumentOutOfRangeException(("TotalWorkItems"), ("TotalWorkItems must not be negative."))
            End If
            CProgressBar.Maximum = Value
            ComputeCompletionRatio()
        End Set
    End Property

    Public Property FinishedWorkItems() As Integer
        Get
            Return CProgressBar.Value
        End Get
        Set
            If Value < 0 Then
                Throw New ArgumentOutOfRangeException(("FinishedWorkItems"), ("FinishedWorkItems must not be negative."))
            End If
            ' Values above the total are capped so the bar never exceeds Maximum.
            If Value > TotalWorkItems Then
                CProgressBar.Value = TotalWorkItems
            Else
                CProgressBar.Value = Value
            End If
            ComputeCompletionRatio()
        End Set
    End Property

    Public Sub Start()
        myEstimater.Start()
        CDelayedTextTimer.Enabled = True
        CElapsedTimeTimer.Enabled = True
        CElapsedTime.Visible = True
    End Sub

    Public Sub Finish()
        CompletionRatio = 1.0F
        ' Replaces the remaining-time text with the elapsed duration after the ratio update has
        ' written it.
        CRemainingTime.Text = "Dauer: " + myEstimater.ElapsedTimeText
        CFinishTime.Text = String.Empty
        CDelayedTextTimer.Enabled = False
        CElapsedTimeTimer.Enabled = False
        CElapsedTime.Visible = False
    End Sub
End Class
