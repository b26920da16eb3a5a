' Generic layout cell that adds a required, read-only content object of type TContent to the base
' cell's parent and coordinate.
Namespace Hints

    Public MustInherit Class LayoutTableCellBase(Of TContent)
        Inherits LayoutTableCellBase
        Private myContent As TContent

        ''' <exception cref="ArgumentNullException"><paramref name="content"/> is a null reference.</exception>
        Protected Sub New(ByVal parent As LayoutTable, ByVal coordinate As LayoutCellCoordinate, ByVal content As TContent)
            MyBase.New(parent, coordinate)
            ' Parent and coordinate are already stored by the base constructor when a null content
            ' throws here.
            If content Is Nothing Then Throw New ArgumentNullException("content")
            Me.myContent = content
        End Sub

        Public ReadOnly Property Content() As TContent
            Get
                Return Me.myContent
            End Get
        End Property
    End Class
End Namespace
