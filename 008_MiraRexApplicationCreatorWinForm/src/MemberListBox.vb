' Wraps a caption label, a list box and a browse button as one control and turns their raw UI
' events into three events of its own. A selection change is passed on with its original
' arguments, a double-click on the list becomes MoveMember, and a button click becomes Browse. The
' list is filled by binding a StringCollection to the list box, and the Text property is
' redirected to the label. The selection is read and written through guarded wrappers that report
' -1 instead of failing when nothing is bound.
Imports System.Security.Permissions
Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis

Public Class MemberListBox

    Public Sub New()
        MyBase.New()

        'Diese Anweisung ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub

    Public Event SelectedIndexChanged As EventHandler
    Protected Sub OnSelectedIndexChanged(ByVal e As EventArgs)
        RaiseEvent SelectedIndexChanged(Me, e)
    End Sub

    Public Event Browse As EventHandler
    Protected Sub OnBrowse(ByVal e As EventArgs)
        RaiseEvent Browse(Me, e)
    End Sub

    Public Event MoveMember As EventHandler
    Protected Sub OnMoveMember(ByVal e As EventArgs)
        RaiseEvent MoveMember(Me, e)
    End Sub

    Private Sub cListBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cListBox.SelectedIndexChanged
        OnSelectedIndexChanged(e)
    End Sub

    ''' <summary>
    ''' A double-click raises MoveMember with empty arguments instead of the list box's own and
    ''' names no item; the current entry is whatever SelectedIndex reports.
    ''' </summary>
    Private Sub cListBox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cListBox.DoubleClick
        OnMoveMember(EventArgs.Empty)
    End Sub

    Private Sub cButtonBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cButtonBrowse.Click
        OnBrowse(EventArgs.Empty)
    End Sub

    Public Overrides Property Text() As String
        Get
            Return cLabel.Text
        End Get
        Set(ByVal Value As System.String)
            ' The text lives in the label, not in the control's own Text, so TextChanged has to be
            ' raised by hand.
            cLabel.Text = Value
            OnTextChanged(EventArgs.Empty)
        End Set
    End Property

    <SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly")> _
    Property DataSource() As System.Collections.Specialized.StringCollection
        Get
            Return CType(cListBox.DataSource, System.Collections.Specialized.StringCollection)
        End Get
        Set(ByVal Value As System.Collections.Specialized.StringCollection)
            cListBox.DataSource = Value
            ' For an empty collection this clears the selection; for Nothing the SelectedIndex
            ' setter does nothing, because DataSource is then Nothing.
            If Value Is Nothing OrElse Value.Count = 0 Then
                SelectedIndex = -1
            End If
        End Set
    End Property

    Property SelectedIndex() As Integer
        Get
            ' Returns -1 while the list box is absent or nothing is bound.
            If cListBox Is Nothing OrElse DataSource Is Nothing Then
                Return -1
            End If
            Try
                Return cListBox.SelectedIndex
            Catch ex As System.IndexOutOfRangeException
                Return -1
            End Try
        End Get
        Set(ByVal Value As Integer)
            ' Indices at or beyond the item count are ignored without error; with three items, 3
            ' is dropped and 2 selects the last entry.
            If Not cListBox Is Nothing AndAlso Not DataSource Is Nothing _
                    AndAlso Value < cListBox.Items.Count Then
                Try
                    cListBox.SelectedIndex = Value
                Catch ex As System.IndexOutOfRangeException
                    Utilities.Logging.Log(ex)
                End Try
            End If
        End Set
    End Property

    ReadOnly Property TopAlignment() As Integer
        Get
            Return cListBox.Top
        End Get
    End Property

    ReadOnly Property RightListMargin() As Integer
        Get
            Return Me.cButtonBrowse.Width
        End Get
    End Property
End Class
