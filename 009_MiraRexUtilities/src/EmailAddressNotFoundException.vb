' Thrown by GetSmtpAddress when no account matches or no mail value qualifies; every constructor,
' including the serialization one, only forwards to Exception.
Option Strict On
Option Explicit On

Imports System.Runtime.Serialization

<Serializable()> _
Public Class EmailAddressNotFoundException
    Inherits Exception

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
