''' <summary>
''' Base class for commandos that are represented as Links.
''' </summary>
''' <remarks></remarks>
Public Class TaskPaneLinkItemControlBase
    Inherits TaskPaneItemControlBase


    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Event TaskPaneLinkItemClicked As EventHandler

    Protected Sub OnTaskPaneLinkItemClicked()
        RaiseEvent TaskPaneLinkItemClicked(Me, EventArgs.Empty)
    End Sub


    Private Sub CLinkLabel_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles CLinkLabel.LinkClicked
        Me.OnTaskPaneLinkItemClicked()
    End Sub

    ''' <summary>
    ''' Requires TaskPaneItem to be set first. Returns False when the item may not be offered, so
    ''' the caller can dispose this control instead of showing it.
    ''' </summary>
    Public Overrides Function CreateTaskPaneControls(ByVal factory As TaskPaneControlFactory) As Boolean
        If Me.TaskPaneItem.MayOffer Then
            Me.CLinkLabel.Text = Me.TaskPaneItem.FriendlyName
            ' The description goes on the control, the icon and the label, so hovering over any of
            ' them shows it.
            Me.CToolTip.SetToolTip(Me, Me.TaskPaneItem.Description)
            Me.CToolTip.SetToolTip(Me.CIcon, Me.TaskPaneItem.Description)
            Me.CToolTip.SetToolTip(Me.CLinkLabel, Me.TaskPaneItem.Description)

            ' Derived classes check for a missing icon afterwards and pick a default.
            Dim iconHint = Me.TaskPaneItem.Hints.FindFirst(Of Hints.TableIconHint)()

            If iconHint IsNot Nothing Then
                Me.Icon = iconHint.IconAsBitmap
            End If

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Stored directly in CIcon.Image; Nothing means no icon has been chosen yet.
    ''' </summary>
    Public Property Icon() As Image
        Get
            Return Me.CIcon.Image
        End Get
        Set(ByVal value As Image)
            Me.CIcon.Image = value
        End Set
    End Property
End Class
