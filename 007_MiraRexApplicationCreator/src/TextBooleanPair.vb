Imports MiraRex.Utilities.Collections

''' <summary>
''' A text with a checked flag: an entry of a checkable list or tree in a wizard step. The text is
''' unique within a TextBooleanPairCollection.
''' </summary>
Public Class TextBooleanPair
    Implements IUniqueProperty(Of String)

    Private myText As String = String.Empty
    Private myChecked As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal text As String)
        Me.Text = text
    End Sub

    Public Property Text() As String
        Get
            Return myText
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then Throw New ArgumentNullException("Text")
            If value <> myText Then
                OnUniquePropertyChanging(New UniquePropertyChangingEventArgs(Of String)(value))
                myText = value
                OnUniquePropertyChanged(EventArgs.Empty)
            End If
        End Set
    End Property

    Public Event CheckedChanged As EventHandler

    Public Property Checked() As Boolean
        Get
            Return myChecked
        End Get
        Set(ByVal value As Boolean)
            If value <> myChecked Then
                myChecked = value
                RaiseEvent CheckedChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

#Region "IUniqueProperty impl"
    Public Event UniquePropertyChanging(ByVal sender As Object, ByVal e As UniquePropertyChangingEventArgs(Of String)) Implements IUniqueProperty(Of String).UniquePropertyChanging

    Public Event UniquePropertyChanged(ByVal sender As Object, ByVal e As EventArgs) Implements IUniqueProperty(Of String).UniquePropertyChanged

    Protected Sub OnUniquePropertyChanging(ByVal e As UniquePropertyChangingEventArgs(Of String)) Implements IUniqueProperty(Of String).OnUniquePropertyChanging
        RaiseEvent UniquePropertyChanging(Me, e)
    End Sub

    Protected Sub OnUniquePropertyChanged(ByVal e As EventArgs) Implements IUniqueProperty(Of String).OnUniquePropertyChanged
        RaiseEvent UniquePropertyChanged(Me, e)
    End Sub

    Public ReadOnly Property UniquePropertyValue() As String Implements IUniqueProperty(Of String).UniquePropertyValue
        Get
            Return myText
        End Get
    End Property
#End Region

End Class
