Namespace TaskPane
    ''' <summary>
    ''' Represents an item which adopts subitems
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class ParentItemBase
        Inherits ItemBase
        ''' <summary>
        ''' Each parent creates its own child collection; ChildItems has no setter, so callers fill
        ''' the collection in place.
        ''' </summary>
        Private myChildItems As New ItemBaseCollection

        Protected Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

        Protected Sub New(ByVal name As String, ByVal friendlyName As String)
            MyBase.New(name, friendlyName)
        End Sub

        'Die ChildItems sind bei Parents geschachtelt.
        Public ReadOnly Property ChildItems() As ItemBaseCollection
            Get
                Return myChildItems
            End Get
        End Property

        ''' <summary>
        '''Returns the maximal nesting count
        ''' </summary>
        Public Function GetSubitemNestingCount() As Integer
            ' Counts this level plus the deepest nested parent below it, and plain items add no
            ' depth. A title holding only links gives 1; a title holding a title holding a title
            ' gives 3.
            Dim MaxNestingCount As Integer = 0
            For Each item As ItemBase In myChildItems
                Dim temp As ParentItemBase = TryCast(item, ParentItemBase)
                If temp IsNot Nothing Then
                    Dim NestingCount As Integer = temp.GetSubitemNestingCount
                    If NestingCount > MaxNestingCount Then
                        MaxNestingCount = NestingCount
                    End If
                End If
            Next
            ' The +1 counts this item itself, so an empty parent yields 1.
            Return MaxNestingCount + 1
        End Function

    End Class
End Namespace
