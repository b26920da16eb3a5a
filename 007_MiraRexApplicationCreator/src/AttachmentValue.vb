Option Explicit On
Option Infer Off
Option Strict On

Imports System.Runtime.Serialization

''' <summary>
''' Holds one typed content value and raises ContentChanged only when that value really changes. It
''' writes and reads its metadata, then the content, then a stop flag, in that order.
''' </summary>
Public MustInherit Class AttachmentValue(Of TContent)
    Inherits AttachmentValueBase

  Public Event ContentChanged As EventHandler

  Private myContent As TContent

  Protected Sub New(ByVal field As FieldTypes.AttachmentField(Of TContent))
    MyBase.New(field)
  End Sub

  Public Overridable Property Content() As TContent
    Get
      Return myContent
    End Get
    Set(ByVal value As TContent)
      ' The first test catches a switch between Nothing and a value, and the second uses Equals.
      ' For example, 5 to 5 or Nothing to Nothing raises nothing, while 5 to 6 raises
      ' ContentChanged.
      If (value Is Nothing) <> (myContent Is Nothing) OrElse (value IsNot Nothing AndAlso value.Equals(myContent) = False) Then
        myContent = value
        OnContentChanged()
      End If
    End Set
  End Property

  Protected Sub OnContentChanged()
    RaiseEvent ContentChanged(Me, EventArgs.Empty)
  End Sub

  Protected Overloads Overrides Sub Deserialize(ByVal formatter As IFormatter, ByVal sourceStream As IO.Stream)
    DeserializeMetadata(formatter, sourceStream)
    Dim readContent As Object = formatter.Deserialize(sourceStream)
    ' Serialize writes Nothing as DBNull, so DBNull is mapped back to Nothing here.
    If Convert.IsDBNull(readContent) Then
      Content = Nothing
    Else
      ' Going through the setter means loading raises ContentChanged whenever the read value
      ' differs.
      Content = DirectCast(readContent, TContent)
    End If
    ExpectStopFlag(sourceStream)
  End Sub

  Protected Overloads Overrides Sub Serialize(ByVal formatter As IFormatter, ByVal targetStream As IO.Stream)
    SerializeMetadata(formatter, targetStream)
    If myContent Is Nothing Then
      formatter.Serialize(targetStream, DBNull.Value)
    Else
      formatter.Serialize(targetStream, myContent)
    End If
    ' Deserialize expects the stop flag right after the content, so both methods must keep this
    ' order.
    WriteStopFlag(targetStream)
  End Sub

  Public Overrides ReadOnly Property IsNull() As Boolean
    Get
      ' The value is null when the base reports null or no content is set.
      Return MyBase.IsNull OrElse myContent Is Nothing
    End Get
  End Property

End Class
