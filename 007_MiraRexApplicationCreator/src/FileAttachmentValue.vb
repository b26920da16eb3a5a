Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports System.Drawing
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.Utilities

Public Class FileAttachmentValue
    Inherits AttachmentValue(Of Byte())

    Public Sub New(ByVal field As FileAttachmentField)
        MyBase.New(field)
    End Sub

    <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")>
    Public Overrides Sub Load(ByVal fileName As String)
        MyBase.Load(fileName)
        Content = My.Computer.FileSystem.ReadAllBytes(fileName)

        Try
            Using tempIcon As System.Drawing.Icon = IconExtraction.GetIconFromFilePath(fileName, IconExtraction.IconSize.Small)
                If tempIcon Is Nothing Then
                    myIcon = Nothing
                Else
                    myIcon = tempIcon.ToBitmap()
                End If
            End Using
        Catch ex As Exception
            myIcon = Nothing
            Logging.Log(ex)
        End Try
    End Sub

    Private myIcon As Image

    Public Property Icon As Image
        Get
            Return myIcon
        End Get
        Set(value As Image)
            myIcon = value
        End Set
    End Property

    ''' <summary>
    ''' After the base data comes one flag: a stop flag means no icon, and a continue flag is
    ''' followed by the formatter-serialized icon. A closing stop flag always follows. Deserialize
    ''' reads these items in exactly the same order.
    ''' </summary>
    Protected Overrides Sub Serialize(ByVal formatter As System.Runtime.Serialization.IFormatter,
                                      ByVal targetStream As IO.Stream)
        MyBase.Serialize(formatter, targetStream)

        If Icon Is Nothing Then
            WriteStopFlag(targetStream)
        Else
            WriteContinueFlag(targetStream)
            formatter.Serialize(targetStream, Icon)
        End If

        WriteStopFlag(targetStream)
    End Sub

    Protected Overrides Sub Deserialize(ByVal formatter As System.Runtime.Serialization.IFormatter,
                                        ByVal sourceStream As IO.Stream)
        MyBase.Deserialize(formatter, sourceStream)

        If ReadFlag(sourceStream) Then Icon = DirectCast(formatter.Deserialize(sourceStream), Image)

        ExpectStopFlag(sourceStream)
    End Sub

    ''' <summary>
    ''' The stored bytes are written unchanged, with no conversion.
    ''' </summary>
    Protected Overrides Sub SaveContentToStream(ByVal targetStream As Stream)
        targetStream.Write(Content, 0, Content.Length)
    End Sub
End Class
