Imports System.Drawing.Drawing2D

''' <summary>
''' A label that, when clicked or when its mnemonic is pressed, focuses its target control and
''' selects all of its content (see <see cref="IFullySelectableControl" />).
''' </summary>
Public Class FullSelectLabel
    Inherits Label

    Private myFilledWithPoints As Boolean
    ''' <summary>
    ''' Fills the room between the end of the text and the right edge with a dotted line.
    ''' </summary>
    Public Property FilledWithPoints() As Boolean
        Get
            Return myFilledWithPoints
        End Get
        Set(ByVal value As Boolean)
            If value <> myFilledWithPoints Then
                myFilledWithPoints = value
                Invalidate()
            End If
        End Set
    End Property

    Private myFixedTargetControl As Control
    ''' <summary>
    ''' The control the label selects. Nothing means the next control in tab order, as with a plain
    ''' label.
    ''' </summary>
    Public Property FixedTargetControl() As Control
        Get
            Return myFixedTargetControl
        End Get
        Set(ByVal value As Control)
            myFixedTargetControl = value
        End Set
    End Property

    Private Sub SelectTarget()
        Dim target As Control = myFixedTargetControl
        If target Is Nothing AndAlso Parent IsNot Nothing Then
            target = Parent.GetNextControl(Me, True)
        End If
        If target Is Nothing Then Return

        target.Select()
        If TypeOf target Is IFullySelectableControl Then
            DirectCast(target, IFullySelectableControl).SelectFullContent()
        ElseIf TypeOf target Is TextBoxBase Then
            DirectCast(target, TextBoxBase).SelectAll()
        ElseIf TypeOf target Is UpDownBase Then
            DirectCast(target, UpDownBase).Select(0, target.Text.Length)
        End If
    End Sub

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        MyBase.OnClick(e)
        SelectTarget()
    End Sub

    Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
        If UseMnemonic AndAlso Enabled AndAlso Visible AndAlso IsMnemonic(charCode, Text) Then
            SelectTarget()
            Return True
        End If
        Return MyBase.ProcessMnemonic(charCode)
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        If Not myFilledWithPoints Then Return

        Dim flags As TextFormatFlags = If(UseMnemonic, TextFormatFlags.Default, TextFormatFlags.NoPrefix)
        Dim textSize As Size = TextRenderer.MeasureText(e.Graphics, Text, Font, ClientSize, flags)
        ' The dots run along the bottom of the text line, wherever TextAlign puts it.
        Dim y As Integer
        Select Case TextAlign
            Case ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight
                y = textSize.Height
            Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                y = (ClientSize.Height + textSize.Height) \ 2
            Case Else
                y = ClientSize.Height
        End Select
        y -= 4
        If textSize.Width < ClientSize.Width - 2 Then
            Using p As New Pen(ForeColor)
                p.DashStyle = DashStyle.Dot
                e.Graphics.DrawLine(p, textSize.Width, y, ClientSize.Width - 2, y)
            End Using
        End If
    End Sub

End Class
