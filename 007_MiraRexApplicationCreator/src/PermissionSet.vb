''' <summary>
''' Represents an SQL-similar permission or privilege on a Role.
''' </summary>
Public Class PermissionSet

    ' CAUTION: The ImplementationInteger constants must not overlap each other
    ' in the numeric bits they represent! no bit marks two different privileges!
    Private myOperations As Operations

    Public Property Operations() As Operations
        Get
            Return myOperations
        End Get
        Set(ByVal value As Operations)
            myOperations = value
        End Set
    End Property

    Public Sub Grant(ByVal operations As Operations)
        myOperations = myOperations Or operations
    End Sub

    Public Sub Revoke(ByVal operation As Operations)
        ' Clears only the given bits and leaves all other grants in place.
        myOperations = myOperations And Not operation
    End Sub

    Default Public ReadOnly Property IsGranted(ByVal operations As Operations) As Boolean
        Get
            ' True only if every requested bit is set. Example: with 0101 granted, asking for
            ' 0100 is true and asking for 0110 is false; asking for no bits is always true.
            Return ((myOperations And operations) = operations)
        End Get
    End Property

End Class
