Namespace TaskPane
    ''' <summary>
    ''' Represents a subtitle
    ''' </summary>
    ''' <remarks></remarks>
    Public Class TitleItem
        Inherits ParentItemBase

        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

        Public Sub New(ByVal name As String, ByVal friendlyName As String)
            ' The one-argument base constructor is used, so a null or empty friendly name leaves
            ' whatever default it sets in place.
            MyBase.New(name)
            If Not String.IsNullOrEmpty(friendlyName) Then MyBase.FriendlyName = friendlyName
        End Sub

    End Class
End Namespace
