Namespace Mathematics
    ''' <summary>
    ''' A point given by its X and Y values.
    ''' </summary>
    Public Structure Coordinate
        Private myX As Double
        Private myY As Double

        Public Sub New(ByVal x As Double, ByVal y As Double)
            myX = x
            myY = y
        End Sub

        Public ReadOnly Property X() As Double
            Get
                Return myX
            End Get
        End Property

        Public ReadOnly Property Y() As Double
            Get
                Return myY
            End Get
        End Property
    End Structure
End Namespace
