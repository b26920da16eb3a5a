' Defines an image attachment field. Its constructor registers eight image file extensions, each
' with all actions allowed, and every value it creates carries the field's current maximum width
' and height. The DataGate members convert between the stored byte array and a
' BitmapAttachmentValue. CreateAttachmentValue builds the empty value, ConvertToRich fills it
' through Deserialize, and ConvertToPoor calls Serialize, with Nothing standing for null in both
' directions. Generated code gets new values through the same CreateAttachmentValue call, so the
' size limits apply there too.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Diagnostics.CodeAnalysis
Imports System.Globalization


Namespace FieldTypes
  Public Class BitmapAttachmentField
    Inherits AttachmentField(Of Bitmap)
    Implements IDataGateRichTyped(Of Byte(), BitmapAttachmentValue)
    ''' <summary>
    ''' Upper bound checked by both the MaxBitmapWidth and MaxBitmapHeight setters; each setting
    ''' must lie between 1 and this value, inclusive.
    ''' </summary>
    Public Const AbsoluteMaxBitmapDimension As Integer = 46340

#Region "Helpers"
    ''' <summary>
    ''' Runs from the constructor after MyBase.New has finished, so the inherited ValidExtensions
    ''' collection is already available; the jpeg/jpg and tif/tiff spellings are each added as
    ''' separate entries.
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

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
      MyBase.New(name, isNullable)
      RegisterValidExtensions()
    End Sub

    <SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
    Public Overrides Function CreateAttachmentValue() As AttachmentValueBase
      ' Passes the limits as they stand at the time of this call, which is 800 by 800 unless the
      ' properties were changed beforehand.
      Return New BitmapAttachmentValue(Me, myMaxBitmapWidth, myMaxBitmapHeight)
    End Function

    Private myMaxBitmapWidth As Integer = 800

    Public Property MaxBitmapWidth() As Integer
      Get
        Return myMaxBitmapWidth
      End Get
      Set(ByVal value As Integer)
        ' Because Or is used, both comparisons always run; for example, 0 or 46341 throws, while 1
        ' and 46340 are accepted.
        If value < 1 Or value > AbsoluteMaxBitmapDimension Then
          Throw New ArgumentOutOfRangeException(String.Format("MaxBitmapWidth must be between 1 and {0}.", AbsoluteMaxBitmapDimension), "MaxBitmapWidth")
        End If

        myMaxBitmapWidth = value
      End Set
    End Property

    Private myMaxBitmapHeight As Integer = 800

    Public Property MaxBitmapHeight() As Integer
      Get
        Return myMaxBitmapHeight
      End Get
      Set(ByVal value As Integer)
        If value < 1 Or value > AbsoluteMaxBitmapDimension Then
          Throw New ArgumentOutOfRangeException(String.Format("MaxBitmapHeight must be between 1 and {0}.", AbsoluteMaxBitmapDimension), "MaxBitmapHeight")
        End If

        myMaxBitmapHeight = value
      End Set
    End Property

#Region "DataGate"
    ''' <summary>
    ''' The nullable flag is ignored, so nullable and non-nullable uses get the same rich type name.
    ''' </summary>
    Default Protected Overrides ReadOnly Property DataGateRichTypeFullName(ByVal nullable As Boolean) As String
      Get
        Return "MiraRex.ApplicationCreator.BitmapAttachmentValue"
      End Get
    End Property

    Public Function ConvertToPoor(ByVal value As BitmapAttachmentValue) As Byte() Implements IDataGateRichTyped(Of Byte(), BitmapAttachmentValue).ConvertToPoor
      ' Both a missing value and a value flagged as null map to Nothing, so no bytes are written
      ' for them.
      If value Is Nothing OrElse value.IsNull Then
        Return Nothing
      Else
        Return value.Serialize()
      End If
    End Function

    Public Function ConvertToRich(ByVal value As Byte()) As BitmapAttachmentValue Implements IDataGateRichTyped(Of Byte(), BitmapAttachmentValue).ConvertToRich
      If value Is Nothing Then
        Return Nothing
      Else
        ' Goes through the overridable CreateAttachmentValue, so the value is bound to this field
        ' and its current size limits before Deserialize fills it from the bytes.
        Dim attachmentValue = CType(CreateAttachmentValue(), BitmapAttachmentValue)

        attachmentValue.Deserialize(value)

        Return attachmentValue
      End If
    End Function

    Protected Overrides ReadOnly Property DataGateNewValueCode() As String
      Get
        ' Produces one line of generated VB that calls CreateAttachmentValue on this field through
        ' its parent's name and casts the result to the rich type name. Parent must therefore be
        ' set before this property is read.
        Return String.Format(CultureInfo.InvariantCulture, _
                              "        Return DirectCast(Fields.[{0}].[{1}].CreateAttachmentValue(), {2})", _
                              Me.Parent.Name, Me.Name, Me.DataGateRichTypeFullName(False))
      End Get
    End Property
#End Region

    Public Overrides ReadOnly Property IsValidForInteractiveAdHocQuery() As Boolean
      Get
        Return True
      End Get
    End Property
  End Class
End Namespace
