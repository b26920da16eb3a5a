Namespace TaskPane
    ''' <summary>
    ''' Abstract base class for all task pane items which do something (as opposed
    ''' to subtitles).
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class LinkItemBase
        Inherits ItemBase

        Protected Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

    End Class
End Namespace
