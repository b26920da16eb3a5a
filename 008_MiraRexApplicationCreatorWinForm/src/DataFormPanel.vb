''' <summary>
''' A titled container: the caption label cLabel sits above cPanel, and callers put one content
''' control into cPanel through Place. Text and TextVisible control the caption, and hiding it moves
''' cPanel up to the top edge. PreferredHeight and PreferredWidth ask the first control in cPanel
''' for its own preferred size, add the caption offset to the height, and with realize set they
''' resize this control to match. That first control must implement IPreferredSize, otherwise the
''' DirectCast throws InvalidCastException.
''' </summary>
Public Class DataFormPanel
    Implements IPreferredSize

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Set the correct font sizes according to the font sizes available
        'on the system
        MiraRex.WinForms.StandardForms.VisualStyleForm.ScaleControlToScaleFactor(cLabel)
    End Sub

    ''' <summary>
    ''' myText holds the caption without the padding that is added for the label, so Text returns
    ''' exactly what was set, with Nothing stored as an empty string.
    ''' </summary>
    Private myText As String = String.Empty, myTextVisible As Boolean = True

    Private Sub DataFormPanel_VisibleChanged( _
            ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles MyBase.VisibleChanged
        cLabel.FlatStyle = FlatStyle.Standard
    End Sub

    Public Property TextVisible() As Boolean
        Get
            Return myTextVisible
        End Get
        Set(ByVal Value As Boolean)
            myTextVisible = Value
            cLabel.Visible = Value
            If myTextVisible Then
                ' cPanel starts below the caption. PreferredHeight reads cPanel.Top, so hiding the
                ' caption also shrinks the preferred height by the label height.
                cPanel.Top = cLabel.Height
            Else
                cPanel.Top = 0
            End If
        End Set
    End Property

    Public Overrides Property Text() As String
        Get
            Return myText
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                myText = String.Empty
            Else
                myText = Value
            End If
            ' The leading space is added to the label's display only and never to myText.
            cLabel.Text = " " + myText
        End Set
    End Property

    Public Property Description() As String
        Get
            Return CtlToolTip.GetToolTip(cLabel)
        End Get
        Set(ByVal Value As String)
            CtlToolTip.SetToolTip(cLabel, Value)
            ' The tooltip is set on both the caption and the panel itself, but the getter reads it
            ' back from the label only.
            CtlToolTip.SetToolTip(Me, Value)
        End Set
    End Property

    Public ReadOnly Property Place() As Panel
        Get
            Return cPanel
        End Get
    End Property

    '****************************
    '** Implementation of interface IPreferredSize
    '****************************
    Public ReadOnly Property PreferredHeight(ByVal realize As Boolean) As Integer Implements IPreferredSize.PreferredHeight
        Get
            ' Starting from cPanel.Top includes the caption height, or 0 when TextVisible is
            ' False. For example, a 20-pixel label and a child that prefers 100 give 120.
            Dim myPreferredHeight As Integer = cPanel.Top
            If cPanel.Controls.Count > 0 Then
                ' Only the first control in cPanel is consulted. It receives the same realize
                ' flag, so the whole nested tree is resized in a single call.
                myPreferredHeight += DirectCast( _
                    cPanel.Controls(0), IPreferredSize).PreferredHeight(realize)
            End If
            If realize Then
                Me.Height = myPreferredHeight
            End If
            Return myPreferredHeight
        End Get
    End Property

    Public ReadOnly Property PreferredWidth(ByVal realize As Boolean) As Integer _
            Implements IPreferredSize.PreferredWidth
        Get
            Dim myPreferredWidth As Integer
            If cPanel.Controls.Count = 0 Then
                ' An empty place reports a width of 0, and with realize set it collapses this
                ' control to zero width.
                myPreferredWidth = 0
            Else
                myPreferredWidth = DirectCast( _
                    cPanel.Controls(0), IPreferredSize).PreferredWidth(realize)
            End If
            If realize Then
                Me.Width = myPreferredWidth
            End If
            Return myPreferredWidth
        End Get
    End Property

    Private Sub DataFormPanel_Load( _
            ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles MyBase.Load
        If Not MiraRex.WinForms.StandardForms.EnvironmentChecker.UseVisualStyles Then
            ' When visual styles are off, the caption takes the system ActiveCaption colour to
            ' stand out as a title bar.
            cLabel.BackColor = SystemColors.ActiveCaption
        End If
    End Sub
End Class
