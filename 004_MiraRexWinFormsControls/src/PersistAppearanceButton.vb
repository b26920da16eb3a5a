Option Explicit On 
Option Strict On
Imports MiraRex.WinForms.StandardForms
''' <summary>
'''  Presents a generic button, which allows the user to toggle persistence
'''  of both the appearance and the position of an implementing form.
''' </summary>
Public Class PersistAppearanceButton

#Region "Ctor"
    ''' <summary>
    '''  Creates a new instance
    ''' </summary>
    Public Sub New()
        MyBase.New()
        '
        'This call is required by the Windows Form Designer.
        '
        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    '''  Searches the parent chain for the <see cref="persistedForm" /> and
    '''  disables the button, if no such form is found.
    ''' </summary>
    Private Sub PersistAppearanceButton_VisibleChanged( _
        ByVal sender As Object, ByVal e As EventArgs) _
        Handles MyBase.VisibleChanged

        ' The search runs on every visibility change until a form is found, and is skipped after
        ' that.
        If persistedForm IsNot Nothing Then
            'OK, everything is initialized already
            Return
        End If

        ' This character is drawn in the Webdings font set in the designer.
        cButton.Text = CStr(Chr(235))

        'Now we attempt to find the persisted form ... it may or may not be
        'supported
        Dim persistedControl As Control = Parent
        ' The nearest ancestor implementing IPersistentAppearanceForm wins, so nested forms use
        ' the innermost one.
        Do Until _
            persistedControl Is Nothing _
            OrElse TypeOf persistedControl Is IPersistentAppearanceForm

            persistedControl = persistedControl.Parent
        Loop

        If persistedControl Is Nothing Then

            'no legal parent for persisting was found
            persistedForm = Nothing

            cButton.Enabled = False

        Else

            'The previously initialized parent is a good candidate for
            'persisting...
            persistedForm = DirectCast(persistedControl, IPersistentAppearanceForm)

            cButton.Enabled = True
            ' The colour is synchronised now, because PersistAppearanceChanged only reports later
            ' changes.
            CheckState()

        End If

    End Sub

    ''' <summary>
    ''' WithEvents hooks PersistAppearanceChanged on assignment and unhooks the previous form.
    ''' </summary>
    Private WithEvents persistedForm As IPersistentAppearanceForm

#Region "Implementation"
    ''' <summary>
    '''  Updates the fore color of the button according to the
    '''  PersistAppearance state of the <see cref="persistedForm" />.
    ''' </summary>
    Private Sub CheckState()

        If persistedForm Is Nothing Then
            Return
        End If

        Dim c As Color
        If persistedForm.PersistAppearance Then
            c = SystemColors.ControlText
        Else
            c = SystemColors.GrayText
        End If
        ' ForeColor is assigned only when the colour differs, avoiding a repaint when nothing
        ' changed.
        If c.Equals(cButton.ForeColor) = False Then
            cButton.ForeColor = c
        End If

    End Sub

    ''' <summary>
    '''  Toggles the PersistAppearance state of <see cref="persistedForm" />.
    ''' </summary>
    Private Sub cButton_Click( _
        ByVal sender As Object, ByVal e As EventArgs) _
        Handles cButton.Click

        If persistedForm Is Nothing Then
            Return
        End If

        ' The colour is not set here. It follows the form's PersistAppearanceChanged event.
        persistedForm.PersistAppearance = Not persistedForm.PersistAppearance

    End Sub

    ''' <summary>
    '''  Called when PersistAppearance of the persisted form changed.
    ''' </summary>
    Private Sub persistedForm_PersistAppearanceChanged( _
        ByVal sender As Object, ByVal e As EventArgs) Handles _
        persistedForm.PersistAppearanceChanged

        CheckState()

    End Sub
#End Region

End Class
