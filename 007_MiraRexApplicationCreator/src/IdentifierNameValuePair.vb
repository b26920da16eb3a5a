Imports MiraRex.Utilities.Collections

''' <summary>
''' A value stored under an identifier name, such as a procedure parameter value or a requested
''' field value. The identifier name is unique within an IdentifierNameValuePairCollection.
''' </summary>
<Serializable()> _
Public Class IdentifierNameValuePair
    Implements IUniqueProperty(Of String)

    Private myIdentifierName As String = String.Empty
    Private myValue As Object = DBNull.Value

    Public Sub New()
    End Sub

    Public Sub New(ByVal identifierName As String, ByVal value As Object)
        Me.IdentifierName = identifierName
        myValue = value
    End Sub

    Public Property IdentifierName() As String
        Get
            Return myIdentifierName
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then Throw New ArgumentNullException("IdentifierName")
            If value <> myIdentifierName Then
                OnUniquePropertyChanging(New UniquePropertyChangingEventArgs(Of String)(value))
                myIdentifierName = value
                OnUniquePropertyChanged(EventArgs.Empty)
            End If
        End Set
    End Property

    Public Property Value() As Object
        Get
            Return myValue
        End Get
        Set(ByVal value As Object)
            myValue = value
        End Set
    End Property

#Region "IUniqueProperty impl"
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
            Return myIdentifierName
        End Get
    End Property
#End Region

End Class
