' Paints the panel background as a linear gradient from BackColor to BackColor2, in the direction
' set by BackGradientMode. Each of the two properties repaints the panel and raises its changed
' event only when the new value differs from the stored one. When
' EnvironmentChecker.UseVisualStyles is false, or the panel has zero width or height, the plain
' base panel background is painted instead.
Option Strict On
Option Explicit On 
Imports System.Drawing.Drawing2D
Imports MiraRex.WinForms.StandardForms
Public Class GradientPanel
    Inherits Panel

    ''' <summary>
    '''  Occurs when the <see cref="BackColor2" /> property has changed.
    ''' </summary>
    Public Event BackColor2Changed As EventHandler

    ''' <summary>
    '''  Raises the <see cref="BackColor2Changed" /> event.
    ''' </summary>
    Protected Sub OnBackColor2Changed(ByVal e As EventArgs)
        RaiseEvent BackColor2Changed(Me, e)
    End Sub

    ''' <summary>
    '''  Occurs when the <see cref="BackGradientMode" /> property has changed.
    ''' </summary>
    Public Event BackGradientModeChanged As EventHandler

    ''' <summary>
    '''  Raises the <see cref="BackGradientModeChanged" /> event.
    ''' </summary>
    Protected Sub OnBackGradientModeChanged(ByVal e As EventArgs)
        RaiseEvent BackGradientModeChanged(Me, e)
    End Sub

    Private myBackColor2 As System.Drawing.Color = SystemColors.Control
    Private myBackGradientMode As System.Drawing.Drawing2D.LinearGradientMode = LinearGradientMode.Vertical

    Public Sub New()
        MyBase.New()
        ' ResizeRedraw is needed because the gradient is stretched over the display rectangle, so
        ' any resize changes every pixel. Double buffering keeps the full repaint from flickering.
        SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.DoubleBuffer, True)
    End Sub

    Public Property BackColor2() As System.Drawing.Color
        Get
            Return myBackColor2
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ' Assigning the current colour again does nothing, so there is no repaint and no
            ' event.
            If Value.Equals(myBackColor2) = False Then
                myBackColor2 = Value
                Invalidate()
                OnBackColor2Changed(EventArgs.Empty)
            End If
        End Set
    End Property

    Public Property BackGradientMode() As LinearGradientMode
        Get
            Return myBackGradientMode
        End Get
        Set(ByVal Value As LinearGradientMode)
            If Value <> myBackGradientMode Then
                myBackGradientMode = Value
                Invalidate()
                OnBackGradientModeChanged(EventArgs.Empty)
            End If
        End Set
    End Property

    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        ' A zero-sized panel skips the gradient, because a gradient brush cannot be built on an
        ' empty rectangle.
        If EnvironmentChecker.UseVisualStyles AndAlso (Width > 0 AndAlso Height > 0) Then
            ' With Vertical mode, BackColor is at the top and BackColor2 at the bottom.
            Dim lg As New LinearGradientBrush(DisplayRectangle, BackColor, BackColor2, myBackGradientMode)
            Try
                pevent.Graphics.FillRectangle(lg, DisplayRectangle)
            Finally
                ' The brush is released even if FillRectangle throws.
                lg.Dispose()
            End Try
        Else
            MyBase.OnPaintBackground(pevent)
        End If

    End Sub

End Class
