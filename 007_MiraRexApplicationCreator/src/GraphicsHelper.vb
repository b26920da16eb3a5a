''' <summary>
''' Bitmap helpers for pasted attachment images and command button images.
''' </summary>
Public NotInheritable Class GraphicsHelper

  Private Sub New()
  End Sub

  ''' <summary>
  ''' Returns image scaled down, keeping its proportions, so that neither side exceeds maxPixel.
  ''' A smaller image is returned unscaled as a copy.
  ''' </summary>
  Public Shared Function GetScaledImage(ByVal image As Image, ByVal maxPixel As Integer) As Image
    If image Is Nothing Then Throw New ArgumentNullException("image")
    If maxPixel <= 0 Then Throw New ArgumentOutOfRangeException("maxPixel")
    Dim ratio As Single = Math.Min(1.0F, maxPixel / CSng(Math.Max(image.Width, image.Height)))
    Dim width As Integer = Math.Max(1, CInt(image.Width * ratio))
    Dim height As Integer = Math.Max(1, CInt(image.Height * ratio))
    Dim result As New Bitmap(width, height)
    Using g As Graphics = Graphics.FromImage(result)
      g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
      g.DrawImage(image, 0, 0, width, height)
    End Using
    Return result
  End Function

  ''' <summary>
  ''' Returns a new bitmap of image; transparent parts become white where
  ''' pasteTransparentBitmapOnWhiteBackground is set, and white rows and columns at the borders
  ''' are cut off where trimWhiteBorder is set (an all-white image stays as it is).
  ''' </summary>
  Public Shared Function GetAdjustedBitmap(ByVal image As Image, ByVal pasteTransparentBitmapOnWhiteBackground As Boolean, ByVal trimWhiteBorder As Boolean) As Bitmap
    If image Is Nothing Then Throw New ArgumentNullException("image")
    Dim result As New Bitmap(image.Width, image.Height)
    Using g As Graphics = Graphics.FromImage(result)
      If pasteTransparentBitmapOnWhiteBackground Then g.Clear(Color.White)
      g.DrawImage(image, 0, 0, image.Width, image.Height)
    End Using
    If Not trimWhiteBorder Then Return result

    Dim left As Integer = result.Width, right As Integer = -1, top As Integer = result.Height, bottom As Integer = -1
    For y As Integer = 0 To result.Height - 1
      For x As Integer = 0 To result.Width - 1
        Dim pixel As Color = result.GetPixel(x, y)
        If Not (pixel.R = 255 AndAlso pixel.G = 255 AndAlso pixel.B = 255) AndAlso pixel.A <> 0 Then
          left = Math.Min(left, x) : right = Math.Max(right, x)
          top = Math.Min(top, y) : bottom = Math.Max(bottom, y)
        End If
      Next
    Next
    If right < 0 Then Return result
    Dim trimmed As Bitmap = result.Clone(New Rectangle(left, top, right - left + 1, bottom - top + 1), result.PixelFormat)
    result.Dispose()
    Return trimmed
  End Function

End Class
