' Describes a bitmap attachment field whose values are JPEG bitmap values. It inherits the image
' extensions and size limits, and replaces only value creation and the rich type used for data
' access.
Namespace FieldTypes
  Public Class JpegBitmapAttachmentField
  Inherits BitmapAttachmentField
  Implements IDataGateRichTyped(Of Byte(), JpegBitmapAttachmentValue)

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
      MyBase.New(name, isNullable)
    End Sub


#Region " Creation "

#Disable Warning CA2000
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
    Public Overrides Function CreateAttachmentValue() As AttachmentValueBase
#Enable Warning CA2000
      ' Reads the inherited public size properties, so JPEG values get the same width and height
      ' limits as plain bitmap values.
      Return New JpegBitmapAttachmentValue(Me, Me.MaxBitmapWidth, Me.MaxBitmapHeight)
    End Function


#End Region


#Region " IDataGateRichTyped Members "

    Protected Overrides ReadOnly Property DataGateRichTypeFullName(ByVal nullable As Boolean) As String
      Get
        Return "MiraRex.ApplicationCreator.JpegBitmapAttachmentValue"
      End Get
    End Property

#Region " Conversion "

    Public Function ConvertToPoor(ByVal value As JpegBitmapAttachmentValue) As Byte() Implements IDataGateRichTyped(Of Byte(), JpegBitmapAttachmentValue).ConvertToPoor
      If value Is Nothing OrElse value.IsNull Then Return Nothing

      Return value.Serialize()
    End Function

    ''' <summary>
    ''' Shadows the base conversion to return the JPEG value type. Creation goes through this
    ''' class's CreateAttachmentValue before the bytes are loaded.
    ''' </summary>
    Public Shadows Function ConvertToRich(ByVal value As Byte()) As JpegBitmapAttachmentValue Implements IDataGateRichTyped(Of Byte(), JpegBitmapAttachmentValue).ConvertToRich
      If value Is Nothing Then Return Nothing

      Dim retval As JpegBitmapAttachmentValue = DirectCast(Me.CreateAttachmentValue(), JpegBitmapAttachmentValue)
      retval.Deserialize(value)
      Return retval
    End Function
#End Region


#End Region

  End Class

End Namespace
