' Describes a database field whose values are image attachments. Its allowed file extensions are
' the common image formats, and each new value is limited to a maximum width and height. Each
' attachment value is built by CreateAttachmentValue, which passes in the current limits.
' ConvertToPoor and ConvertToRich turn values into a byte array and back for data access. The
' DataGate properties emit the type name and the one line of generated code that creates a fresh
' value through this field.
Option Strict On
Option Explicit On
Option Infer Off

Namespace FieldTypes
  Public Class BitmapAttachmentField
  Inherits AttachmentField(Of System.Drawing.Bitmap)
  Implements IDataGateRichTyped(Of Byte(), BitmapAttachmentValue)

#Region " Implementation "

    ''' <summary>
    ''' Each extension is registered with every action allowed. The constructor calls this once, so
    ''' the list starts as exactly these eight entries.
    ''' </summary>
    Private Sub RegisterValidExtensions()
      With MyBase.ValidExtensions
        .Add(New ActionableFileExtension("bmp", ActionableFileExtension.ValidActionTypes.AllActions))
        .Add(New ActionableFileExtension("gif", ActionableFileExtension.ValidActionTypes.AllActions))
        .Add(New ActionableFileExtension("ico", ActionableFileExtension.ValidActionTypes.AllActions))
        .Add(New ActionableFileExtension("jpeg", ActionableFileExtension.ValidActionTypes.AllActions))
        .Add(New ActionableFileExtension("jpg", ActionableFileExtension.ValidActionTypes.AllActions))
        .Add(New ActionableFileExtension("png", ActionableFileExtension.ValidActionTypes.AllActions))
        .Add(New ActionableFileExtension("tif", ActionableFileExtension.ValidActionTypes.AllActions))
        .Add(New ActionableFileExtension("tiff", ActionableFileExtension.ValidActionTypes.AllActions))
      End With
    End Sub

#End Region

#Region " Construction "

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
      MyBase.New(name, isNullable)
      RegisterValidExtensions()
    End Sub

#End Region

#Region " Overriden "

#Region " Creation "

#Disable Warning CA2000
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
    Public Overrides Function CreateAttachmentValue() As AttachmentValueBase
#Enable Warning CA2000

      ' The limits are Integers passed by value, so a value keeps the width and height in force
      ' when it was created. Changing the properties later does not affect values that already
      ' exist.
      Return New BitmapAttachmentValue(Me, Me.myMaxBitmapWidth, Me.myMaxBitmapHeight)
    End Function

#End Region

#End Region

#Region " Properties "

    Public Property MaxBitmapWidth() As Integer
      Get
        Return Me.myMaxBitmapWidth
      End Get
      Set(ByVal value As Integer)
        ' Both properties accept 1 through AbsoluteMaxBitmapDimension inclusive. Zero, negative
        ' numbers and anything above the absolute limit throw.
        If value < 1 Or value > Me.AbsoluteMaxBitmapDimension Then
          Throw New ArgumentOutOfRangeException(String.Format("MaxBitmapWidth must be between 1 and {0}.", Me.AbsoluteMaxBitmapDimension), "MaxBitmapWidth")
        End If
        Me.myMaxBitmapWidth = value
      End Set
    End Property
    ''' <summary>
    ''' Used when MaxBitmapWidth is never set.
    ''' </summary>
    Private myMaxBitmapWidth As Integer = 800
    Public Property MaxBitmapHeight() As Integer
      Get
        Return Me.myMaxBitmapHeight
      End Get
      Set(ByVal value As Integer)
        If value < 1 Or value > Me.AbsoluteMaxBitmapDimension Then
          Throw New ArgumentOutOfRangeException(String.Format("MaxBitmapHeight must be between 1 and {0}.", Me.AbsoluteMaxBitmapDimension), "MaxBitmapHeight")
        End If
        Me.myMaxBitmapHeight = value
      End Set
    End Property
    ''' <summary>
    ''' Used when MaxBitmapHeight is never set.
    ''' </summary>
    Private myMaxBitmapHeight As Integer = 800

#End Region

#Region " IDataGateRichTyped Members "

    ''' <summary>
    ''' The nullable flag is ignored, so nullable and non-nullable fields name the same rich type.
    ''' </summary>
    Protected Overrides ReadOnly Property DataGateRichTypeFullName(ByVal nullable As Boolean) As String
      Get
        Return "MiraRex.ApplicationCreator.BitmapAttachmentValue"
      End Get
    End Property

#Region " Conversion "

    Public Function ConvertToPoor(ByVal value As BitmapAttachmentValue) As Byte() Implements IDataGateRichTyped(Of Byte(), BitmapAttachmentValue).ConvertToPoor
      ' Both a missing value and a value flagged IsNull map to Nothing, which is what the database
      ' stores for an empty attachment.
      If value Is Nothing OrElse value.IsNull Then Return Nothing

      Return value.Serialize()
    End Function

    Public Function ConvertToRich(ByVal value As Byte()) As BitmapAttachmentValue Implements IDataGateRichTyped(Of Byte(), BitmapAttachmentValue).ConvertToRich
      If value Is Nothing Then Return Nothing

      ' The value is created through CreateAttachmentValue rather than with New, so it picks up
      ' this field and its current size limits before the bytes are loaded into it.
      Dim retval As BitmapAttachmentValue = DirectCast(Me.CreateAttachmentValue(), BitmapAttachmentValue)
      retval.Deserialize(value)
      Return retval
    End Function

#End Region


    ''' <summary>
    ''' Emits one line of generated code. For table Person and field Photo it is: Return
    ''' DirectCast(Fields.[Person].[Photo].CreateAttachmentValue(),
    ''' MiraRex.ApplicationCreator.BitmapAttachmentValue).
    ''' </summary>
    Protected Overrides ReadOnly Property DataGateNewValueCode() As String
      Get
        Return String.Format(System.Globalization.CultureInfo.InvariantCulture, _
"        Return DirectCast(Fields.[{0}].[{1}].CreateAttachmentValue(), {2})", _
               Me.Parent.Name, _
               Me.Name, _
               Me.DataGateRichTypeFullName(False))
      End Get
    End Property

#End Region

  End Class

End Namespace
