' Specializes the bitmap attachment field so that created and converted values are
' JpegBitmapAttachmentValue objects, while keeping the inherited extension list and size limits.
' CreateAttachmentValue passes the inherited MaxBitmapWidth and MaxBitmapHeight to each new value.
' ConvertToRich builds a value that way and deserializes the bytes into it, while ConvertToPoor
' serializes it, with Nothing standing for null in both directions.
Imports System.Diagnostics.CodeAnalysis

Namespace FieldTypes
  Public Class JpegBitmapAttachmentField
    Inherits BitmapAttachmentField
    Implements IDataGateRichTyped(Of Byte(), JpegBitmapAttachmentValue)

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
      MyBase.New(name, isNullable)
    End Sub

    <SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
    Public Overrides Function CreateAttachmentValue() As AttachmentValueBase
      ' Reads the limits through the inherited properties, so it uses whatever was set on this
      ' field before the call.
      Return New JpegBitmapAttachmentValue(Me, MyBase.MaxBitmapWidth, MyBase.MaxBitmapHeight)
    End Function

#Region "DataGate"
    Default Protected Overrides ReadOnly Property DataGateRichTypeFullName(ByVal nullable As Boolean) As String
      Get
        Return "MiraRex.ApplicationCreator.JpegBitmapAttachmentValue"
      End Get
    End Property

    Public Function ConvertToPoor(ByVal value As JpegBitmapAttachmentValue) As Byte() Implements IDataGateRichTyped(Of Byte(), JpegBitmapAttachmentValue).ConvertToPoor
      If value Is Nothing OrElse value.IsNull Then
        Return Nothing
      Else
        Return value.Serialize
      End If
    End Function

    Public Function ConvertToRich(ByVal value As Byte()) As JpegBitmapAttachmentValue Implements IDataGateRichTyped(Of Byte(), JpegBitmapAttachmentValue).ConvertToRich
      If value Is Nothing Then
        Return Nothing
      Else
        ' Relies on the CreateAttachmentValue override above; the cast fails if that override
        ' stops returning a JpegBitmapAttachmentValue.
        Dim attachmentValue = CType(CreateAttachmentValue(), JpegBitmapAttachmentValue)

        attachmentValue.Deserialize(value)

        Return attachmentValue
      End If
    End Function
#End Region

  End Class
End Namespace
