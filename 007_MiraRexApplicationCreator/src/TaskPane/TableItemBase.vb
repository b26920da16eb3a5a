Namespace TaskPane
    ''' <summary>
    ''' Abstract base class for all items associated with a table; its Table property
    ''' is neccessary for all action items.
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class TableItemBase
        Inherits LinkItemBase

        Private myTable As Table

        Private Sub CheckInternal()
            MyBase.Check()
            If Me.Table.MasterForm Is Nothing Then
                Throw New InvalidTaskPaneItemException(String.Format("Table {0} has no associated MasterForm.", myTable.Name))
            End If
        End Sub

        Protected Sub New(ByVal name As String, ByVal table As Table)
            MyBase.New(name)
            If table Is Nothing Then Throw New ArgumentNullException("table")
            myTable = table
            CheckInternal()
        End Sub

        Public ReadOnly Property Table() As Table
            Get
                Return myTable
            End Get
        End Property


        ''' <summary>
        ''' Checks this item's integrity.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub Check()
            MyBase.Check()
            CheckInternal()
        End Sub

    End Class
End Namespace
