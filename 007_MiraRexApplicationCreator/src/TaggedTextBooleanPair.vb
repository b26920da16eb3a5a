''' <summary>
''' A TextBooleanPair that carries the object it stands for.
''' </summary>
Public Class TaggedTextBooleanPair(Of T)
    Inherits TextBooleanPair

    Private ReadOnly myTag As T

    Public Sub New(ByVal tag As T, ByVal text As String)
        MyBase.New(text)
        myTag = tag
    End Sub

    Public ReadOnly Property Tag() As T
        Get
            Return myTag
        End Get
    End Property

End Class
