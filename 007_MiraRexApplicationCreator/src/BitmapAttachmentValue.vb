Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.Utilities
Imports System.Drawing
Imports System.Drawing.Imaging

Public Class BitmapAttachmentValue
    Inherits AttachmentValue(Of Bitmap)
    Implements IDisposable

    ''' <summary>
    ''' Both limits are overwritten by the constructor; they cap every ScaleBitmap call, including
    ''' the scaling done before serialization.
    ''' </summary>
    Private myMaxBitmapWidth As Integer = 800
    Private myMaxBitmapHeight As Integer = 800

    Public Sub New(ByVal field As AttachmentField(Of Bitmap),
                      ByVal maxWidth As Integer,
                      ByVal maxHeight As Integer)

        MyBase.New(field)

        ' Each limit must lie between 1 and 46340 inclusive; a value outside that range throws
        ' before any state is set.
        If maxWidth < 1 Or maxWidth > 46340 Then _
            Throw New ArgumentOutOfRangeException(
                   String.Format("maxWidth must be between 1 and {0}.", 46340), "maxWidth")
        myMaxBitmapWidth = maxWidth
        If maxHeight < 1 Or maxHeight > 46340 Then _
            Throw New ArgumentOutOfRangeException(
                   String.Format("maxHeight must be between 1 and {0}.", 46340), "maxheight")
        myMaxBitmapHeight = maxHeight
    End Sub

    <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
    Public Overrides Sub Load(ByVal fileName As String)
        MyBase.Load(fileName)

        Try
            Dim imgStream As New MemoryStream(File.ReadAllBytes(fileName))
            imgStream.Seek(0, SeekOrigin.Begin)
            Using tempBmp As New Bitmap(imgStream)
                Content = New Bitmap(tempBmp)
            End Using
        Catch ex As Exception
            Throw New ArgumentException(String.Format("Die Datei {0} ist keine gültige Bilddatei.", fileName),
                                        "fileName",
                                        ex)
        End Try
    End Sub

#Region "Bearbeitungsfunktionen"

    ''' <summary>
    ''' This scales to the instance limits that were fixed at construction.
    ''' </summary>
    Public Sub ScaleBitmap()
        ScaleBitmap(myMaxBitmapWidth, myMaxBitmapHeight)
    End Sub

    <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
    Public Sub ScaleBitmap(ByVal maxWidth As Integer, ByVal maxHeight As Integer)

        If maxWidth < 1 Or maxWidth > 46340 Then _
            Throw New ArgumentOutOfRangeException(
                   String.Format("maxWidth must be between 1 and {0}.", 46340), "maxWidth")
        If maxHeight < 1 Or maxHeight > 46340 Then _
            Throw New ArgumentOutOfRangeException(
                   String.Format("maxHeight must be between 1 and {0}.", 46340), "maxheight")

        If maxWidth > myMaxBitmapWidth Then maxWidth = myMaxBitmapWidth
        If maxHeight > myMaxBitmapHeight Then maxHeight = myMaxBitmapHeight

        If Content IsNot Nothing Then
            If Content.Width > maxWidth Or Content.Height > maxHeight Then
                Dim ratio As Single

                ' Cross products choose the binding side without dividing; for 1600x900 into
                ' 800x800, 1600*800 = 1,280,000 exceeds 900*800 = 720,000, so the ratio is
                ' 800/1600 = 0.5, giving 800x450.
                If Content.Width * maxHeight > Content.Height * maxWidth Then
                    ratio = maxWidth / CSng(Content.Width)
                Else
                    ratio = maxHeight / CSng(Content.Height)
                End If

                ' A ratio capped at 1 guarantees the image is never enlarged.
                If ratio > 1 Then ratio = 1

                ' CType rounds each scaled dimension to the nearest integer. The target is 24-bit
                ' RGB, so any alpha channel is dropped in the scaled copy.
                Dim newBitmap As New Bitmap(CType(Content.Width * ratio, Integer),
                                            CType(Content.Height * ratio, Integer),
                                            PixelFormat.Format24bppRgb)
                Using g As Graphics = Graphics.FromImage(newBitmap)
                    g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                    g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                    g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality

                    Using wrapMode As New ImageAttributes()
                        ' TileFlipXY mirrors the edge pixels outward, so bicubic sampling at the
                        ' borders does not blend in empty pixels and produce a dark or transparent
                        ' fringe.
                        wrapMode.SetWrapMode(Drawing2D.WrapMode.TileFlipXY)
                        g.DrawImage(Content,
                                    New Rectangle(0, 0, newBitmap.Width, newBitmap.Height),
                                    0, 0, Content.Width, Content.Height,
                                    GraphicsUnit.Pixel,
                                    wrapMode)
                    End Using
                End Using

                ' The old bitmap is disposed before it is replaced, so its GDI+ resources are not
                ' left to the finalizer.
                Content.Dispose()
                Content = newBitmap
            End If
        End If
    End Sub

    ''' <summary>
    ''' RotateFlip changes the existing bitmap in place without assigning Content, so the change is
    ''' signalled explicitly; RotateRight does the same.
    ''' </summary>
    Public Sub RotateLeft()
        If Content IsNot Nothing Then
            Content.RotateFlip(RotateFlipType.Rotate270FlipNone)
            OnContentChanged()
        End If
    End Sub

    Public Sub RotateRight()
        If Content IsNot Nothing Then
            Content.RotateFlip(RotateFlipType.Rotate90FlipNone)
            OnContentChanged()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The image is scaled to the instance limits before writing, so stored images never exceed
    ''' them. The trailing stop flag is what Deserialize checks with ExpectStopFlag, so both methods
    ''' must keep this order.
    ''' </summary>
    Protected Overrides Sub Serialize(ByVal formatter As System.Runtime.Serialization.IFormatter,
                                      ByVal targetStream As IO.Stream)
        ScaleBitmap()
        MyBase.Serialize(formatter, targetStream)
        WriteStopFlag(targetStream)
    End Sub

    Protected Overrides Sub Deserialize(ByVal formatter As System.Runtime.Serialization.IFormatter,
                                        ByVal sourceStream As IO.Stream)
        MyBase.Deserialize(formatter, sourceStream)
        ExpectStopFlag(sourceStream)
    End Sub

    Public ReadOnly Property MaxBitmapWidth() As Integer
        Get
            Return myMaxBitmapWidth
        End Get
    End Property

    Public ReadOnly Property MaxBitmapHeight() As Integer
        Get
            Return myMaxBitmapHeight
        End Get
    End Property

    Public Sub CopyToClipboard()
        If Content IsNot Nothing Then
            My.Computer.Clipboard.SetImage(Content)
        End If
    End Sub

    <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
    Public Function PasteFromClipboard() As Boolean
        Return PasteFromClipboard(False, False)
    End Function

    <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
    Public Function PasteFromClipboard(ByVal pasteTransparentBitmapOnWhiteBackground As Boolean,
                                       ByVal trimWhiteBorder As Boolean) As Boolean
        If My.Computer.Clipboard.ContainsImage Then
            Dim tempBmp As Image = My.Computer.Clipboard.GetImage()
            If tempBmp IsNot Nothing Then
                Content = GraphicsHelper.GetAdjustedBitmap(tempBmp,
                                                           pasteTransparentBitmapOnWhiteBackground,
                                                           trimWhiteBorder)
                ContentDate = Date.Now

                If Field.ValidExtensions.Count = 0 Then
                    ExtensionWithoutDot = "bmp"
                Else
                    ExtensionWithoutDot = Field.ValidExtensions(0).ExtensionWithoutDot
                End If

                SourceFileName = "Zwischenablage" & DottedExtension
            End If
            Return True
        Else
            Return False
        End If
    End Function

    <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
    Public Sub PasteScreenshot(ByVal bounds As Rectangle)
        Dim temp As New Bitmap(bounds.Width, bounds.Height)
        Using g As Graphics = Graphics.FromImage(temp)
            g.CopyFromScreen(bounds.Left, bounds.Top, 0, 0, bounds.Size)
        End Using
        Content = temp
        ContentDate = Date.Now

        If Field.ValidExtensions.Count = 0 Then
            ExtensionWithoutDot = "bmp"
        Else
            ExtensionWithoutDot = Field.ValidExtensions(0).ExtensionWithoutDot
        End If
        SourceFileName = "Bildschirmfoto" & DottedExtension
    End Sub

    ''' <summary>
    ''' Extensions are mapped by exact string match; any extension not listed throws
    ''' NotSupportedException, and SaveContentToStream fails with it.
    ''' </summary>
    Public Function GetImageFormat() As ImageFormat
        Select Case ExtensionWithoutDot
            Case "bmp"
                Return ImageFormat.Bmp
            Case "gif"
                Return ImageFormat.Gif
            Case "ico"
                Return ImageFormat.Icon
            Case "jpg", "jpeg"
                Return ImageFormat.Jpeg
            Case "png"
                Return ImageFormat.Png
            Case "tif", "tiff"
                Return ImageFormat.Tiff
            Case "wmf"
                Return ImageFormat.Wmf
            Case "emf"
                Return ImageFormat.Emf
            Case Else
                Throw New NotSupportedException(String.Format("There is no ImageFormat for the extension {0}.",
                                                               DottedExtension))
        End Select
    End Function

    Protected Overrides Sub SaveContentToStream(ByVal targetStream As Stream)
        Content.Save(targetStream, GetImageFormat())
    End Sub

    ''' <summary>
    ''' The caller's format is used regardless of the extension. The write time is set only after
    ''' the stream has been closed by the Using block.
    ''' </summary>
    Public Overloads Sub Save(ByVal fileName As String, ByVal format As ImageFormat)
        Using targetStream As Stream = GetSaveStream(fileName, True)
            Content.Save(targetStream, format)
        End Using
        SetLastWriteTime(fileName)
    End Sub

    ''' <summary>
    ''' The result is -1 when there is no content or the height is 0; otherwise it is width divided
    ''' by height, e.g. 800x450 gives about 1.78.
    ''' </summary>
    Public ReadOnly Property AspectRatio As Double
        Get
            If IsNull Then Return -1
            Dim bmp As Bitmap = Content
            If bmp.Height = 0 Then Return -1
            Return bmp.Width / bmp.Height
        End Get
    End Property

    Private disposedValue As Boolean
    ''' <summary>
    ''' The bitmap is disposed only once and only on explicit disposal; disposedValue becomes True
    ''' even when disposing is False.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                Dim temp As Bitmap = Content
                If temp IsNot Nothing Then
                    temp.Dispose()
                    Content = Nothing
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
