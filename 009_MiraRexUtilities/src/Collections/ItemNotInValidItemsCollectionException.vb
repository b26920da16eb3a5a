' Serializable exception thrown by ItemCheckingCollection when an item, new or already present, is
' missing from the ValidItemsCollection.
Namespace Collections
  <Serializable()> _
  <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId:="InValid")> _
  Public Class ItemNotInValidItemsCollectionException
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

    ''' <summary>
    ''' Required alongside the Serializable attribute so an instance can be rebuilt on
    ''' deserialization.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub
  End Class
End Namespace
