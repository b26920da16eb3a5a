' Exception type for wizard errors. It provides the usual constructors, including the protected
' one that rebuilds the Serializable type from SerializationInfo.
Imports System.Runtime.Serialization

Namespace Wizards
<Serializable>
Public Class WizardException
    Inherits Exception

    Public Sub New()
        MyBase.New()
    End Sub

    Sub New(message As String)
        MyBase.New(message)
    End Sub

    Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
End Namespace
