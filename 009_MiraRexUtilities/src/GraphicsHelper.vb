''' <summary>Image helpers for pasted bitmaps and command images.</summary>
Public NotInheritable Class GraphicsHelper

  Private Sub New()
  End Sub

  ''' <summary>A copy of the image whose longer side is maxPixel, keeping its proportions.</summary>
  Public Shared Function GetScaledImage(ByVal image As Image, ByVal maxPixel As Integer) As Image
    If image Is Nothing Then Throw New ArgumentNullException("image")
    Dim factor As Double = maxPixel / Math.Max(image.Width, image.Height)
    Dim result As New Bitmap(Math.Max(1, CInt(image.Width * factor)), Math.Max(1, CInt(image.Height * factor)))
    Using g As Graphics = Graphics.FromImage(result)
      g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
      g.DrawImage(image, 0, 0, result.Width, result.Height)
    End Using
    Return result
  End Function

  ''' <summary>
  ''' A bitmap copy of the image, drawn on white where transparent parts are to become white, and cut
  ''' to the smallest rectangle that holds every pixel that isn't white where the white border is to go.
  ''' </summary>
  Public Shared Function GetAdjustedBitmap(ByVal image As Image, ByVal pasteTransparentBitmapOnWhiteBackground As Boolean, ByVal trimWhiteBorder As Boolean) As Bitmap
    If image Is Nothing Then Throw New ArgumentNullException("image")
    Dim result As New Bitmap(image.Width, image.Height)
    Using g As Graphics = Graphics.FromImage(result)
      If pasteTransparentBitmapOnWhiteBackground Then g.Clear(Color.White)
      g.DrawImage(image, 0, 0, image.Width, image.Height)
    End Using
    If Not trimWhiteBorder Then Return result
    Dim left As Integer = result.Width, top As Integer = result.Height, right As Integer = -1, bottom As Integer = -1
    For y As Integer = 0 To result.Height - 1
      For x As Integer = 0 To result.Width - 1
        If result.GetPixel(x, y).ToArgb() <> Color.White.ToArgb() Then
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
