' Keeps one tool strip button for each visible MDI child of ManagedMdiParent. Clicking a button
' restores that child if it is minimized and activates it. RefreshMdiChildButtons matches the
' buttons against the parent's MdiChildren. It runs on a one-second timer tick while a parent is
' set, through RefreshItems when a child closes, and when the parent is assigned. The button of
' the active child gets caption colours, which are reapplied on MdiChildActivate and after each
' refresh. The Click and FormClosed handlers added with a button are removed together with it, and
' the timer is stopped and disposed with the strip.
Option Explicit On
Option Strict On

Imports System.Collections.Generic

Imports System.Windows.Forms

Public Class MdiManagerToolStrip
    Inherits ToolStrip

    Public Class MdiChildToolStripButton
        Inherits ToolStripButton

        Dim myChildForm As Form

        Public Sub New(ByVal childForm As Form)
            ' The button takes the form's caption and a bitmap of its icon; the ChildForm setter
            ' later updates only the text.
            MyBase.New(childForm.Text, childForm.Icon.ToBitmap)
            myChildForm = childForm
        End Sub

        Public Property ChildForm() As Form
            Get
                Return myChildForm
            End Get
            Set(ByVal Value As Form)
                myChildForm = Value
                ' Clearing the form also clears the caption. Otherwise Text is assigned only when
                ' the caption really changed.
                If myChildForm Is Nothing Then
                    Text = String.Empty
                Else
                    Dim t As String = myChildForm.Text
                    If t <> Text Then
                        Text = t
                    End If
                End If
            End Set
        End Property

    End Class

#Region "Constructors"
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Init()
    End Sub

    Private Sub Init()
        ' Flow layout lets the buttons wrap onto further rows instead of overflowing.
        GripStyle = ToolStripGripStyle.Hidden
        LayoutStyle = ToolStripLayoutStyle.Flow

        ' The timer is created disabled; the ManagedMdiParent setter turns it on.
        myAutoRefreshTimer = New Timer
        myAutoRefreshTimer.Interval = 1000

    End Sub
#End Region

    ''' <summary>
    ''' Items that are not child buttons carry no handlers and are skipped. This must run while
    ''' ChildForm is still set, because the FormClosed handler is removed from that form.
    ''' </summary>
    Private Sub RemoveEventHandlers(ByVal item As ToolStripItem)
        Dim ch As MdiChildToolStripButton = TryCast(item, MdiChildToolStripButton)
        If ch Is Nothing Then Exit Sub
        RemoveHandler ch.Click, AddressOf MdiChildToolStripButtonClickedHandler
        RemoveHandler ch.ChildForm.FormClosed, AddressOf MdiChildFormClosedHandler
    End Sub

    Private Function FindMdiChildButton(ByVal mdiChildForm As Form) As MdiChildToolStripButton

        For Each i As ToolStripItem In Items
            Dim ch As MdiChildToolStripButton = TryCast(i, MdiChildToolStripButton)
            If ch IsNot Nothing AndAlso ch.ChildForm Is mdiChildForm Then
                Return ch
            End If
        Next

        Return Nothing

    End Function

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
    Private Sub RefreshMdiChildButtons()

        ' With no parent, the list stays empty, so every existing button ends up removed below.
        Dim children As Form() = New Form() {}
        If myManagedMdiParent IsNot Nothing Then children = myManagedMdiParent.MdiChildren

        Dim buttons As New List(Of MdiChildToolStripButton)
        Dim changed As Boolean = False

        ' Starts with every child button. Each visible child that already has a button takes it
        ' off this list, so whatever remains afterwards is stale. For example, with buttons A, B
        ' and C and children A (visible), B (hidden) and D (visible), A is kept, D is added, and B
        ' and C are removed.
        For Each i As ToolStripItem In Me.Items
            Dim ch As MdiChildToolStripButton = TryCast(i, MdiChildToolStripButton)
            If ch IsNot Nothing Then
                buttons.Add(ch)
            End If
        Next

        For Each mdiChildForm As Form In children
            If mdiChildForm.Visible Then
                Dim b As MdiChildToolStripButton = FindMdiChildButton(mdiChildForm)
                If b Is Nothing Then
                    b = New MdiChildToolStripButton(mdiChildForm)
                    AddHandler b.Click, AddressOf MdiChildToolStripButtonClickedHandler
                    AddHandler mdiChildForm.FormClosed, AddressOf MdiChildFormClosedHandler
                    Items.Add(b)
                    changed = True
                Else
                    b.ChildForm = mdiChildForm
                    buttons.Remove(b)
                End If
                ' The tooltip is refreshed on every pass, so content descriptions follow the form
                ' within one timer tick.
                Dim describer As ICurrentContentDescriber = TryCast(mdiChildForm, ICurrentContentDescriber)
                If describer IsNot Nothing Then
                    b.ToolTipText = describer.CurrentContentDescription
                End If
            End If
        Next

        For Each b As MdiChildToolStripButton In buttons
            RemoveEventHandlers(b)
            Items.Remove(b)
            b.ChildForm = Nothing
            changed = True
        Next

        ' The first time the strip holds exactly one item, its current height becomes the minimum
        ' height. After that the height is nonzero, so this never runs again.
        If Items.Count = 1 AndAlso MinimumSize.Height = 0 Then
            MinimumSize = New System.Drawing.Size(0, Me.Height)
        End If

        ' Colours are reapplied here only when buttons were added or removed.
        If changed Then
            VisualizeActiveMdiChild()
        End If

    End Sub

    Private Sub VisualizeActiveMdiChild()

        If myManagedMdiParent Is Nothing Then Exit Sub

        For Each i As ToolStripItem In Items
            Dim ch As MdiChildToolStripButton = TryCast(i, MdiChildToolStripButton)
            If ch IsNot Nothing Then
                ' When no child is active, every button gets the normal control colours.
                If Object.ReferenceEquals(myManagedMdiParent.ActiveMdiChild, ch.ChildForm) Then
                    ch.BackColor = System.Drawing.SystemColors.ActiveCaption
                    ch.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
                Else
                    ch.BackColor = System.Drawing.SystemColors.Control
                    ch.ForeColor = System.Drawing.SystemColors.ControlText
                End If
            End If
        Next

    End Sub

#Region "ManagedMdiParent"
    Private WithEvents myManagedMdiParent As Form

    ''' <summary>
    ''' Because the field is WithEvents, assigning a new parent moves this subscription to it.
    ''' </summary>
    Private Sub myManagedMdiParent_MdiChildActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles myManagedMdiParent.MdiChildActivate

        VisualizeActiveMdiChild()

    End Sub
#End Region

#Region "MdiChildToolStripButton event handling"

    Private Sub MdiChildToolStripButtonClickedHandler(ByVal sender As Object, ByVal e As EventArgs)

        Dim f As Form = DirectCast(sender, MdiChildToolStripButton).ChildForm
        ' A minimized child is restored first, so activating it also shows it.
        If f.WindowState = FormWindowState.Minimized Then f.WindowState = FormWindowState.Normal
        f.Activate()

    End Sub

    Private Sub MdiChildFormClosedHandler(ByVal sender As Object, ByVal e As EventArgs)

        ' A closing child updates the strip at once instead of waiting for the next timer tick.
        RefreshItems()

    End Sub

#End Region

    Private WithEvents myAutoRefreshTimer As Timer

    Private Sub myAutoRefreshTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles myAutoRefreshTimer.Tick

        RefreshMdiChildButtons()

    End Sub

    Private Sub MdiManagerToolStrip_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

        myAutoRefreshTimer.Stop()
        myAutoRefreshTimer.Dispose()

    End Sub

    Public Property ManagedMdiParent() As Form
        Get
            Return myManagedMdiParent
        End Get
        Set(ByVal Value As Form)
            ' Setting Nothing removes all buttons through RefreshItems and disables the timer.
            myManagedMdiParent = Value
            RefreshItems()
            myAutoRefreshTimer.Enabled = (myManagedMdiParent IsNot Nothing)
        End Set
    End Property

    Public Sub RefreshItems()

        Try
            ' Layout is suspended so that adding and removing several buttons triggers only one
            ' layout pass.
            SuspendLayout()
            RefreshMdiChildButtons()
        Finally
            ResumeLayout()
        End Try

        ' Colours are reapplied after every explicit refresh, even when no button changed.
        VisualizeActiveMdiChild()

    End Sub

End Class
