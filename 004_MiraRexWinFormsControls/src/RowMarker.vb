' Draws a row-header marker and turns focus and mouse input into state changes and events. State
' is Saved, Edited or Marked. Entering focus turns Saved into Marked and leaving turns Marked
' back, while a mouse press focuses the control and then raises SelectRecord, or SaveData for an
' Edited row. OnPaint fills a diagonal gradient whose colors depend on State, FormHasFocus and
' EnvironmentChecker.UseVisualStyles, then draws the state icon through PaintControl.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.VisualStyles
Imports MiraRex.WinForms.StandardForms

Partial Public Class RowMarker
    Inherits Control

#Region " Constructor "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' User-drawn and double-buffered, and repainted on every resize so the gradient always
        ' spans the current size.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
    End Sub

#End Region

#Region " SaveData & SelectRecord Event "

    Public Event SaveData As EventHandler(Of SaveDataEventArgs)
    
    ''' <summary>
    ''' Returns what a handler put in SavedSuccessfully. With no handler, or none setting it, the
    ''' result is False; with several handlers, the last one to set it wins.
    ''' </summary>
    Protected Function OnSaveData() As Boolean
        Dim Args As SaveDataEventArgs = New SaveDataEventArgs
        RaiseEvent SaveData(Me, Args)
        Return Args.SavedSuccessfully
    End Function

    Public Event SelectRecord As EventHandler

    Protected Sub OnSelectRecord()
        RaiseEvent SelectRecord(Me, EventArgs.Empty)
    End Sub

#End Region

#Region " Paint "

    Private Sub PaintControl(ByVal pe As PaintEventArgs, ByVal leftColor As Color, ByVal rightColor As Color)
        Using br As New LinearGradientBrush(Me.ClientRectangle, leftColor, rightColor, LinearGradientMode.ForwardDiagonal)
            pe.Graphics.FillRectangle(br, Me.ClientRectangle)
            Dim imageStartY As Integer
            If Me.ClientRectangle.Width > 16 Then
                ' Centers a 16-pixel icon across the width and uses the same offset for both
                ' coordinates: width 24 gives 4, so the icon is drawn at (4, 4), and narrower
                ' widths use 0.
                imageStartY = (Me.ClientRectangle.Width - 16) \ 2
            Else
                imageStartY = 0
            End If
            Select Case Me.myState
                Case RowMarkerState.Saved, RowMarkerState.Marked
                    ' Saved and Marked share the first icon; Edited uses the second.
                    pe.Graphics.DrawImageUnscaled(Me.cImageList.Images(0), imageStartY, imageStartY)
                Case RowMarkerState.Edited
                    pe.Graphics.DrawImageUnscaled(Me.cImageList.Images(1), imageStartY, imageStartY)
            End Select
        End Using
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        Dim leftColor, rightColor As Color

        Select Case Me.myState
            Case RowMarkerState.Saved, RowMarkerState.Edited
                If EnvironmentChecker.UseVisualStyles Then
                    If Me.myFormHasFocus Then
                        leftColor = SystemColors.ActiveCaption
                    Else
                        leftColor = SystemColors.InactiveCaption
                    End If
                    rightColor = SystemColors.Control
                Else
                    ' Without visual styles both colors are the same, so the gradient comes out
                    ' flat.
                    leftColor = SystemColors.InactiveCaption
                    rightColor = SystemColors.InactiveCaption
                End If
                Me.PaintControl(e, leftColor, rightColor)
            Case RowMarkerState.Marked
                If EnvironmentChecker.UseVisualStyles Then
                    If Me.myFormHasFocus Then
                        leftColor = SystemColors.ActiveCaption
                    Else
                        leftColor = SystemColors.InactiveCaption
                    End If
                    rightColor = SystemColors.Highlight
                Else
                    leftColor = SystemColors.ActiveCaption
                    rightColor = SystemColors.ActiveCaption
                End If
                Me.PaintControl(e, leftColor, rightColor)
                ' Marked rows also get a light line down the rightmost pixel column; Width - 1
                ' keeps it inside the control.
                Using p As New Pen(SystemColors.ControlLightLight)
                    Dim w As Integer = Me.Width - 1
                    Dim h As Integer = Me.Height
                    e.Graphics.DrawLine(p, w, 0, w, h)
                End Using
        End Select
    End Sub

#End Region

#Region " Focus "

    Private Sub RowMarker_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        ' Focus only toggles between Saved and Marked; an Edited row keeps its state when entered
        ' or left.
        If Me.myState = RowMarkerState.Saved Then
            Me.State = RowMarkerState.Marked
        End If
    End Sub

    Private Sub RowMarker_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        If Me.myState = RowMarkerState.Marked Then
            Me.State = RowMarkerState.Saved
        End If
    End Sub

    ''' <summary>
    ''' Clicking an edited row asks for saving but leaves State alone. The row stays Edited until
    ''' someone sets State. Clicking any other row selects its record.
    ''' </summary>
    Private Sub RowMarker_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Me.Focus()
        ' If Focus raised Enter, a Saved row is already Marked here; either way SelectRecord is
        ' raised.
        Select Case Me.myState
            Case RowMarkerState.Saved
                Me.State = RowMarkerState.Marked
                Me.OnSelectRecord()
            Case RowMarkerState.Marked
                Me.OnSelectRecord()
            Case RowMarkerState.Edited
                ' The save result is discarded here.
                Me.OnSaveData()
        End Select
    End Sub

#End Region

#Region " State "

    Public Enum RowMarkerState
        Saved
        Edited
        Marked
    End Enum

    ''' <summary>
    ''' Handlers report success by setting SavedSuccessfully, which starts False.
    ''' </summary>
    Public Class SaveDataEventArgs
        Inherits EventArgs
        Public Property SavedSuccessfully() As Boolean
            Get
                Return mySavedSuccessfully
            End Get
            Set(ByVal Value As Boolean)
                mySavedSuccessfully = Value
            End Set
        End Property
        Private mySavedSuccessfully As Boolean = False

    End Class

    Private myState As RowMarkerState = RowMarkerState.Saved
    Public Property State() As RowMarkerState
        Get
            Return Me.myState
        End Get
        Set(ByVal Value As RowMarkerState)
            ' Assigning the current value does nothing, so only real changes cause a repaint.
            If Not Value = Me.myState Then
                Me.myState = Value
                Me.Invalidate()
            End If
        End Set
    End Property

    Private myFormHasFocus As Boolean
    ''' <summary>
    ''' Set from outside. Under visual styles it picks ActiveCaption or InactiveCaption for the
    ''' gradient's left color.
    ''' </summary>
    Public Property FormHasFocus() As Boolean
        Get
            Return Me.myFormHasFocus
        End Get
        Set(ByVal Value As Boolean)
            If Not Me.myFormHasFocus = Value Then
                Me.myFormHasFocus = Value
                Me.Invalidate()
            End If
        End Set
    End Property

#End Region

End Class
