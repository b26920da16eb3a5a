Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports MiraRex.ApplicationCreator.FieldTypes
Imports System.Drawing
Imports System.Drawing.Imaging

Public Class JpegBitmapAttachmentValue
    Inherits BitmapAttachmentValue

    Public Sub New(ByVal field As JpegBitmapAttachmentField, ByVal maxWidth As Integer, ByVal maxHeight As Integer)
        MyBase.New(field, maxWidth, maxHeight)
    End Sub

    ''' <summary>
    ''' The layout is a length prefix followed by the JPEG bytes, or a length of 0 when there is no
    ''' content, then metadata, then a stop flag. The base Serialize is not called, so this format
    ''' differs from the plain bitmap one. Scaling first keeps the JPEG within the limits.
    ''' </summary>
    Protected Overrides Sub Serialize(ByVal formatter As System.Runtime.Serialization.IFormatter,
                                      ByVal targetStream As IO.Stream)
        ScaleBitmap()

        If Content Is Nothing Then
            WritePositiveInteger(targetStream, 0)
        Else
            Using memStream As New MemoryStream
                ' Saving a copy leaves Content's own bitmap and format untouched.
                Using tempBmp As New Bitmap(Content)
                    tempBmp.Save(memStream, ImageFormat.Jpeg)
                End Using

                WritePositiveInteger(targetStream, CType(memStream.Length, Integer))
                targetStream.Write(memStream.ToArray, 0, CType(memStream.Length, Integer))
            End Using
        End If

        SerializeMetadata(formatter, targetStream)

        WriteStopFlag(targetStream)
    End Sub

    <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
    Protected Overrides Sub Deserialize(ByVal formatter As System.Runtime.Serialization.IFormatter,
                                        ByVal sourceStream As IO.Stream)
        ' This mirrors Serialize step by step: a length of 0 yields no content, and otherwise
        ' exactly that many bytes must come back from a single Read, or
        ' AttachmentDeserializationException is thrown.
        Dim imgLength As Integer = ReadPositiveInteger(sourceStream)

        If imgLength = 0 Then
            Content = Nothing
        Else
            Dim imgBytes(0 To imgLength - 1) As Byte
            If sourceStream.Read(imgBytes, 0, imgLength) = imgLength Then
                Using memStream As New MemoryStream(imgBytes)
                    Using tempImage As Image = Image.FromStream(memStream)
                        ' The decoded image is copied into a new Bitmap because Image.FromStream
                        ' needs its stream, which is disposed right after.
                        Content = New Bitmap(tempImage)
                    End Using
                End Using
            Else
                Throw New AttachmentDeserializationException(
                  String.Format("Not all expected {0} bytes could be read.", imgLength))
            End If
        End If

        DeserializeMetadata(formatter, sourceStream)

        ExpectStopFlag(sourceStream)
    End Sub
End Class
