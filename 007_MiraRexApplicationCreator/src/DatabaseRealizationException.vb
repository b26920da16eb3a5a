''' <summary>The DatabaseRealizationException class represents an exception which is thrown when the database
''' realization of the application fails.</summary>
''' <remarks><p class="Remarks">See DatabaseCreatorBase.DoRealize, and thereby the classes SqlServerDatabaseCreator or
''' FirebirdDatabaseCreator for more information. </p></remarks>
<Serializable()>
Public Class DatabaseRealizationException
    Inherits Exception

#Region " Constructors "
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    ''' <summary>
    ''' Keeps the underlying failure as InnerException, so the original cause stays available to the
    ''' caller.
    ''' </summary>
    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

    ''' <summary>
    ''' Together with the Serializable attribute, this constructor lets the exception be rebuilt
    ''' after crossing a serialization boundary.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
#End Region
End Class
