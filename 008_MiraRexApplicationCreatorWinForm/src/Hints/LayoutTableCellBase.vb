' Non-generic base for the cells of a layout table. It holds the owning table and the cell's
' coordinate, raises change events for both, and keeps row and column spans at one or more. The
' coordinate also serves as the cell's unique property, so a changing event carrying the new value
' is raised before it is stored and a changed event after. Derived cells implement FillTableEditor
' and can use GetNeededControlDimension and CreateLabel while building their controls.
Imports MiraRex.Utilities
Imports MiraRex.Utilities.Collections
Imports MiraRex.WinForms.StandardForms

Namespace Hints
    Public MustInherit Class LayoutTableCellBase
        Implements IUniqueProperty(Of LayoutCellCoordinate), IParented(Of LayoutTable)
        Private myParent As LayoutTable
        Private myCoordinate As LayoutCellCoordinate
        Public Event UniquePropertyChanged As EventHandler Implements IUniqueProperty(Of LayoutCellCoordinate).UniquePropertyChanged
        Public Event UniquePropertyChanging As EventHandler(Of UniquePropertyChangingEventArgs(Of LayoutCellCoordinate)) Implements IUniqueProperty(Of LayoutCellCoordinate).UniquePropertyChanging

        ''' <summary>
        ''' Sets the fields directly, so no events fire during construction.
        ''' </summary>
        Protected Sub New(ByVal parent As LayoutTable, ByVal coordinate As LayoutCellCoordinate)
            Me.myParent = parent
            Me.myCoordinate = coordinate
        End Sub

        Friend MustOverride Sub FillTableEditor(ByVal args As FillTableEditorArgs)

        ''' <summary>
        ''' Implements the interface's raise method privately, so outside code can reach it only
        ''' through IUniqueProperty.
        ''' </summary>
        Private Sub OnUniquePropertyChanged(ByVal e As EventArgs) Implements IUniqueProperty(Of LayoutCellCoordinate).OnUniquePropertyChanged
            RaiseEvent UniquePropertyChanged(Me, e)
        End Sub

        Private Sub OnUniquePropertyChanging(ByVal e As UniquePropertyChangingEventArgs(Of LayoutCellCoordinate)) Implements IUniqueProperty(Of LayoutCellCoordinate).OnUniquePropertyChanging
            RaiseEvent UniquePropertyChanging(Me, e)
        End Sub

        Public Property Coordinate() As LayoutCellCoordinate
            Get
                Return Me.myCoordinate
            End Get
            Set(ByVal value As LayoutCellCoordinate)
                ' Assigning an equal coordinate does nothing and raises no events.
                If Not value.Equals(Me.Coordinate) Then
                    ' Raised before the field changes, so handlers see the proposed coordinate in
                    ' the event arguments while Coordinate still returns the old one.
                    RaiseEvent UniquePropertyChanging(Me, New UniquePropertyChangingEventArgs(Of LayoutCellCoordinate)(value))
                    Me.myCoordinate = value
                    RaiseEvent UniquePropertyChanged(Me, EventArgs.Empty)
                End If
            End Set
        End Property
        Public Event ParentChanged As EventHandler Implements IParented(Of LayoutTable).ParentChanged

        Private Sub OnParentChanged(ByVal e As EventArgs) Implements IParented(Of LayoutTable).OnParentChanged
            RaiseEvent ParentChanged(Me, e)
        End Sub

        Public Property Parent() As LayoutTable Implements IParented(Of LayoutTable).Parent
            Get
                Return Me.myParent
            End Get
            Set(ByVal value As LayoutTable)
                ' Compares by reference; only a different table is stored and announced, and there
                ' is no changing event for the parent.
                If value IsNot Me.myParent Then
                    Me.myParent = value
                    RaiseEvent ParentChanged(Me, EventArgs.Empty)
                End If
            End Set
        End Property

        Protected Function GetNeededControlDimension(ByVal style As ControlCreatorInfo.SizeStyle, ByVal controlDimension As Integer, ByVal explicitDimension As Integer) As Integer
            Dim result As Integer
            ' Any style value not listed here leaves result at 0.
            Select Case style
                Case ControlCreatorInfo.SizeStyle.Control
                    result = controlDimension
                Case ControlCreatorInfo.SizeStyle.Explicit
                    result = explicitDimension
                Case ControlCreatorInfo.SizeStyle.Maximum
                    'Wir benötigen nur soviel Platz wie das kleinste Control 
                    '  und benutzen die Maximierung nur, wenn genug Platz ist.
                    result = controlDimension
            End Select
            Return result
        End Function

        ''' <summary>
        ''' Creates a label of the given type, scaled to the current scale factor.
        ''' </summary>
        ''' <param name="text">The text that is displayed on the label.</param>
        ''' <typeparam name="T">A <see cref="Label" /> type.</typeparam>
        ''' <returns>The correctly initialized "Label"-type object.</returns>
        Protected Function CreateLabel(Of T As {New, Label})(ByVal text As String) As T
            Dim result As New T
            ' Scaling is applied to the freshly constructed label of type T before its text is
            ' set.
            VisualStyleForm.ScaleControlToScaleFactor(result)
            result.Text = text
            Return result
        End Function

        Public ReadOnly Property UniquePropertyValue() As LayoutCellCoordinate Implements IUniqueProperty(Of LayoutCellCoordinate).UniquePropertyValue
            Get
                ' Reads the same field as Coordinate, so the two always agree.
                Return Me.myCoordinate
            End Get
        End Property

#Region "Quadratische Properties"
        Public Property RowSpan() As Integer
            Get
                Return myRowSpan
            End Get
            Set(ByVal value As Integer)
                ' Spans start at 1 and 1 means the cell covers only its own row; for example,
                ' setting 0 or -2 throws.
                If value < 1 Then Throw New PropertyOutOfRangeException("RowSpan must be greater than 0.")
                myRowSpan = value
            End Set
        End Property
        Private myRowSpan As Integer = 1

        Public Property ColumnSpan() As Integer
            Get
                Return myColumnSpan
            End Get
            Set(ByVal value As Integer)
                ' Follows the same rule as RowSpan, applied to columns.
                If value < 1 Then Throw New PropertyOutOfRangeException("ColumnSpan must be greater than 0.")
                myColumnSpan = value
            End Set
        End Property
        Private myColumnSpan As Integer = 1
#End Region
    End Class
End Namespace
