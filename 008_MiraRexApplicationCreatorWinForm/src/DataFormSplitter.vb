' Splits an area between two DataFormPanel controls with cSplitter between them: side by side when
' vertical, stacked otherwise. PreferredHeight or PreferredWidth, whichever runs along the split
' axis, stores the two panels' preferred sizes in preferredSize1 and preferredSize2. The Resize
' handler then uses those values through DoAutoSize to size cPanel1, and cPanel2 fills the rest.
' Until a preferred size along that axis has been computed with both values positive, resizing
' leaves cPanel1 alone. In horizontal splits, the layout hints of the two TitledPlace forms decide
' which panel receives extra height.
Imports hints = MiraRex.ApplicationCreator.WinForms.Hints
Public Class DataFormSplitter
    Implements IPreferredSize

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' True means the panels sit side by side, so the split is along the width.
    ''' </summary>
    Private myVertical As Boolean
    ''' <summary>
    ''' These hold the preferred sizes along the split axis only. They are written by PreferredWidth
    ''' when vertical and by PreferredHeight otherwise.
    ''' </summary>
    Private preferredSize1 As Integer
    Private preferredSize2 As Integer
    ''' <summary>
    ''' Remembering the last size lets cPanel1 be recomputed only when the split-axis dimension
    ''' changes, so a resize along the other axis keeps the current splitter position.
    ''' </summary>
    Private oldWidth As Integer
    Private oldHeight As Integer
    Private myTitledPlace1, myTitledPlace2 As hints.TitledPlace

    Private Function GetHeightPreference(ByVal place As hints.TitledPlace) _
            As hints.DataFormBaseLayoutHint.SizePreference
        ' A place with no form, or a form without a DataFormBaseLayoutHint, counts as Normal.
        If place.Form Is Nothing Then
            Return hints.DataFormBaseLayoutHint.SizePreference.Normal
        End If
        Dim myHint As hints.DataFormBaseLayoutHint
        myHint = hints.DataFormBaseLayoutHint.Find(place.Form.Hints)
        If myHint Is Nothing Then
            Return hints.DataFormBaseLayoutHint.SizePreference.Normal
        End If
        Return myHint.HeightPreference
    End Function

    ''' <summary>
    ''' Returns cPanel1's size along the split axis, given the total size and the splitter's
    ''' thickness.
    ''' </summary>
    Private Function DoAutoSize(ByVal totalSize As Integer, _
            ByVal splitterSize As Integer) As Integer
        If totalSize < splitterSize Then
            ' If the area cannot even hold the splitter, the first panel collapses to 0.
            Return 0
        End If
        If Not myVertical Then
            Dim myPref1 As hints.DataFormBaseLayoutHint.SizePreference = _
                GetHeightPreference(myTitledPlace1)
            Dim myPref2 As hints.DataFormBaseLayoutHint.SizePreference = _
                GetHeightPreference(myTitledPlace2)
            If Not (myPref1 = hints.DataFormBaseLayoutHint.SizePreference.MaximalSize) _
                    And myPref2 = hints.DataFormBaseLayoutHint.SizePreference.MaximalSize Then
                ' Only place2 wants maximal height, so cPanel1 keeps its preferred height and
                ' cPanel2 takes all the surplus.
                Return preferredSize1
            End If
            If myPref1 = hints.DataFormBaseLayoutHint.SizePreference.MaximalSize _
                    And Not (myPref2 = hints.DataFormBaseLayoutHint.SizePreference.MaximalSize) Then
                ' Only place1 wants maximal height, so cPanel2 keeps its preferred height. For
                ' example, total 400, splitter 4 and preferredSize2 100 give 296.
                Return totalSize - splitterSize - preferredSize2
            End If
        End If
        ' In every other case the space is shared in proportion to the preferred sizes. For
        ' example, total 404, splitter 4 and preferred sizes 100 and 300 give 400*100\400 = 100.
        ' The integer division rounds down, and cPanel2 fills whatever remains.
        Return (totalSize - splitterSize) * preferredSize1 \ _
            (preferredSize1 + preferredSize2)
    End Function

    Private Sub DataFormSplitter_Resize( _
            ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles MyBase.Resize
        Me.SuspendLayout()
        ' Requiring both sizes to be positive also keeps the divisor in DoAutoSize from being
        ' zero.
        If preferredSize1 > 0 And preferredSize2 > 0 Then
            If myVertical Then
                If Me.Width <> oldWidth Then
                    oldWidth = Me.Width
                    cPanel1.Width = _
                        DoAutoSize(Me.Width, cSplitter.Width)
                End If
            Else
                If Me.Height <> oldHeight Then
                    oldHeight = Me.Height
                    cPanel1.Height = _
                        DoAutoSize(Me.Height, cSplitter.Height)
                End If
            End If
        End If
        Me.ResumeLayout()
    End Sub

    Public Sub New(ByVal vertical As Boolean, ByVal place1 As hints.TitledPlace, _
              ByVal place2 As hints.TitledPlace)
        MyBase.New()

        If place1 Is Nothing Then
            Throw New ArgumentNullException("place1")
        End If
        If place2 Is Nothing Then
            Throw New ArgumentNullException("place2")
        End If

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        myVertical = vertical
        myTitledPlace1 = place1
        myTitledPlace2 = place2
        If vertical Then
            ' cPanel1 and the splitter dock to the same edge while cPanel2 fills the remainder, so
            ' only cPanel1's size ever needs setting.
            cPanel1.Dock = DockStyle.Left
            cSplitter.Dock = DockStyle.Left
            cPanel2.Dock = DockStyle.Fill
        Else
            cPanel1.Dock = DockStyle.Top
            cSplitter.Dock = DockStyle.Top
            cPanel2.Dock = DockStyle.Fill
        End If
    End Sub

    Public ReadOnly Property Vertical() As Boolean
        Get
            Return myVertical
        End Get
    End Property

    Public ReadOnly Property Place1() As DataFormPanel
        Get
            Return cPanel1
        End Get
    End Property

    Public ReadOnly Property Place2() As DataFormPanel
        Get
            Return cPanel2
        End Get
    End Property

    '****************************
    '** Implementation of interface IPreferredSize
    '****************************

    Public ReadOnly Property PreferredHeight(ByVal realize As Boolean) As Integer Implements IPreferredSize.PreferredHeight
        Get
            Dim myPreferredHeight As Integer

            ' Across the split axis the larger panel decides the size; along the axis the two
            ' sizes and the splitter thickness add up.
            If myVertical Then
                Dim myPreferredHeight1, myPreferredHeight2 As Integer
                myPreferredHeight1 = cPanel1.PreferredHeight(realize)
                myPreferredHeight2 = cPanel2.PreferredHeight(realize)
                If myPreferredHeight1 > myPreferredHeight2 Then
                    myPreferredHeight = myPreferredHeight1
                Else
                    myPreferredHeight = myPreferredHeight2
                End If
            Else
                ' Storing the sizes here is what lets the Resize handler split proportionally
                ' afterwards.
                preferredSize1 = cPanel1.PreferredHeight(realize)
                preferredSize2 = cPanel2.PreferredHeight(realize)
                myPreferredHeight = preferredSize1 + cSplitter.Height + preferredSize2
            End If
            If realize Then
                ' If the height changes, this raises Resize, which splits the height using the
                ' sizes just stored.
                Me.Height = myPreferredHeight
            End If
            Return myPreferredHeight
        End Get
    End Property

    Public ReadOnly Property PreferredWidth(ByVal realize As Boolean) As Integer Implements IPreferredSize.PreferredWidth
        Get
            Dim myPreferredWidth As Integer
            If myVertical Then
                ' This mirrors the horizontal case: the widths stored here drive DoAutoSize when
                ' the control is resized along its width.
                preferredSize1 = cPanel1.PreferredWidth(realize)
                preferredSize2 = cPanel2.PreferredWidth(realize)
                myPreferredWidth = preferredSize1 + cSplitter.Width + preferredSize2
            Else
                Dim myPreferredWidth1, myPreferredWidth2 As Integer
                myPreferredWidth1 = cPanel1.PreferredWidth(realize)
                myPreferredWidth2 = cPanel2.PreferredWidth(realize)
                If myPreferredWidth1 > myPreferredWidth2 Then
                    myPreferredWidth = myPreferredWidth1
                Else
                    myPreferredWidth = myPreferredWidth2
                End If
            End If
            If realize Then
                Me.Width = myPreferredWidth
            End If
            Return myPreferredWidth
        End Get
    End Property

End Class
