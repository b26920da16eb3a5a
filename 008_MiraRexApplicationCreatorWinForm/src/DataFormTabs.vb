''' <summary>
''' Tab container whose preferred size is the largest over all pages. The first control on each page
''' must implement IPreferredSize, and empty pages are skipped.
''' </summary>
Public Class DataFormTabs
    Implements IPreferredSize

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'This call is required to set the right font and the right font sizes
        'even on non-winxp systems
        MiraRex.WinForms.StandardForms.VisualStyleForm.ScaleFonts(cTabs, False)
    End Sub

    Public Property Multiline() As Boolean
        Get
            Return cTabs.Multiline
        End Get
        Set(ByVal Value As Boolean)
            cTabs.Multiline = Value
        End Set
    End Property

    Public Sub AddTabPage(ByVal page As TabPage)
        If page Is Nothing Then
            Throw New System.ArgumentNullException("page")
        End If
        cTabs.TabPages.Add(page)
    End Sub

    '****************************
    '** Implementation of interface IPreferredSize
    '****************************
    Public ReadOnly Property PreferredHeight(ByVal realize As Boolean) As Integer Implements IPreferredSize.PreferredHeight
        Get
            'We assume that the tabpages are not ok, so we
            'do an calculation ourselfes
            Dim myMaxHeight As Integer
            ' With realize set, the content of every page is resized, not only the selected one.
            For Each page As TabPage In cTabs.TabPages
                If page.Controls.Count > 0 Then
                    Dim myCurrentPreferredHeight As Integer
                    myCurrentPreferredHeight = DirectCast( _
                        page.Controls(0), IPreferredSize).PreferredHeight(realize)
                    If myCurrentPreferredHeight > myMaxHeight Then
                        myMaxHeight = myCurrentPreferredHeight
                    End If
                End If
            Next
            Dim myPreferredHeight As Integer
            'This is only a pure guess, but it seems to be ok
            myPreferredHeight = myMaxHeight + 6 * cTabs.Top
            If realize Then
                Me.Height = myPreferredHeight
            End If
            Return myPreferredHeight
        End Get
    End Property

    Public ReadOnly Property PreferredWidth(ByVal realize As Boolean) As Integer Implements IPreferredSize.PreferredWidth
        Get
            'We assume that the tabpages are not ok, so we
            'do an calculation ourselfes
            Dim myMaxWidth As Integer
            For Each page As TabPage In cTabs.TabPages
                If page.Controls.Count > 0 Then
                    Dim myCurrentPreferredWidth As Integer
                    myCurrentPreferredWidth = _
                        DirectCast(page.Controls(0), IPreferredSize).PreferredWidth(realize)
                    If myCurrentPreferredWidth > myMaxWidth Then
                        myMaxWidth = myCurrentPreferredWidth
                    End If
                End If
            Next
            Dim myPreferredWidth As Integer
            'This is only a pure guess, but it seems to be ok
            myPreferredWidth = myMaxWidth + 4 * cTabs.Left
            If realize Then
                Me.Width = myPreferredWidth
            End If
            Return myPreferredWidth
        End Get
    End Property

    'Selects the first tab if there is one (a hack)
    Public Sub SelectFirstTab()
        ' The guard leaves a tab control without pages untouched.
        If cTabs.TabCount > 0 Then
            cTabs.SelectedIndex = 0
        End If
    End Sub

End Class
