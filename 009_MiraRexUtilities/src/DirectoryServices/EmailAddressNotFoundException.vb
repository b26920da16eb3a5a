Imports System.Runtime.Serialization
Imports System.Security.Permissions

Imports System.DirectoryServices

Namespace DirectoryServices
    ''' <summary>
    ''' Represents a non-existing e-mail address.
    ''' </summary>
    <Serializable()> Public Class EmailAddressNotFoundException
        Inherits Exception

        ''' <summary>
        ''' Creates a new instance of this class.
        ''' </summary>
        Public Sub New()
            ' These are the standard exception constructors, so callers can create and wrap this
            ' exception in the usual ways.
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Creates a new instance of this class.
        ''' </summary>
        ''' <param name="message">The exception’s message</param>
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        ''' <summary>
        ''' Creates a new instance of this class.
        ''' </summary>
        ''' <param name="message">The exception’s message</param>
        ''' <param name="inner">The exception wrapped by this exception</param>
        Public Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub

        ''' <summary>
        ''' Creates a new instance of this class.
        ''' </summary>
        ''' <param name="info">The <see cref="System.Runtime.Serialization.SerializationInfo" />
        ''' that holds the serialized object data about the exception being thrown. 
        ''' </param>
        ''' <param name="context">The <see cref="System.Runtime.Serialization.StreamingContext" />
        ''' that contains contextual information about the source or destination. 
        ''' </param>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' A Serializable exception needs this constructor to be deserialized, for example when
            ' it crosses an AppDomain boundary.
            MyBase.New(info, context)
        End Sub
    End Class
End Namespace
