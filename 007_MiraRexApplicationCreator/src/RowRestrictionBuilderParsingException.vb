''' <summary>
''' Serializable exception with no members of its own; each of its four constructors passes its
''' arguments unchanged to the matching Exception constructor, including the protected one used for
''' deserialization.
''' </summary>
<Serializable()>
Public Class RowRestrictionBuilderParsingException
  Inherits Exception

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(message As String)
    MyBase.New(message)
  End Sub

  Public Sub New(message As String, inner As Exception)
    MyBase.New(message, inner)
  End Sub

  Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
  End Sub
End Class
