Imports MiraRex.Utilities.Collections

''' <summary>
''' Base of the items that a UniquePropertyItemsCollection keeps unique by a string (the text of a
''' TextBooleanPair, the name of an IdentifierNameValuePair): setting that string raises
''' UniquePropertyChanging before and UniquePropertyChanged after the change.
''' </summary>
<Serializable()> _
Public MustInherit Class UniqueStringPropertyBase
    Implements IUniqueProperty(Of String)

    Private myUniquePropertyValue As String = String.Empty

    Protected Sub SetUniquePropertyValue(ByVal value As String, ByVal propertyName As String)
        If value Is Nothing Then Throw New ArgumentNullException(propertyName)
        If value <> myUniquePropertyValue Then
            OnUniquePropertyChanging(New UniquePropertyChangingEventArgs(Of String)(value))
            myUniquePropertyValue = value
            OnUniquePropertyChanged(EventArgs.Empty)
        End If
    End Sub

    <NonSerialized()> _
    Public Event UniquePropertyChanging(ByVal sender As Object, ByVal e As UniquePropertyChangingEventArgs(Of String)) Implements IUniqueProperty(Of String).UniquePropertyChanging

    <NonSerialized()> _
    Public Event UniquePropertyChanged(ByVal sender As Object, ByVal e As EventArgs) Implements IUniqueProperty(Of String).UniquePropertyChanged

    Protected Sub OnUniquePropertyChanging(ByVal e As UniquePropertyChangingEventArgs(Of String)) Implements IUniqueProperty(Of String).OnUniquePropertyChanging
        RaiseEvent UniquePropertyChanging(Me, e)
    End Sub

    Protected Sub OnUniquePropertyChanged(ByVal e As EventArgs) Implements IUniqueProperty(Of String).OnUniquePropertyChanged
        RaiseEvent UniquePropertyChanged(Me, e)
    End Sub

    Public ReadOnly Property UniquePropertyValue() As String Implements IUniqueProperty(Of String).UniquePropertyValue
        Get
            Return myUniquePropertyValue
        End Get
    End Property

End Class
