''' <summary>
''' A text with a checked flag: an entry of a checkable list or tree in a wizard step. The text is
''' unique within a TextBooleanPairCollection.
''' </summary>
Public Class TextBooleanPair
    Inherits UniqueStringPropertyBase

    Private myChecked As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal text As String)
        Me.Text = text
    End Sub

    Public Property Text() As String
        Get
            Return UniquePropertyValue
        End Get
        Set(ByVal value As String)
            SetUniquePropertyValue(value, "Text")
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

End Class
