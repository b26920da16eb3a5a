' Describes a database field whose values are arbitrary file attachments stored as bytes. The
' allowed extensions come either from the constructor or from a general application option named
' by ValidFileExtensionsOptionField. In the option case the list is rebuilt each time
' ValidExtensions is read. Values are created through CreateAttachmentValue and converted to and
' from byte arrays for data access.
Option Strict On
Option Explicit On
Option Infer Off

Namespace FieldTypes
  Public Class FileAttachmentField
  Inherits AttachmentField(Of Byte())
  Implements IDataGateRichTyped(Of Byte(), FileAttachmentValue)

#Region " Construction "

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
      MyBase.New(name, isNullable)
    End Sub

    Public Sub New(ByVal name As String, _
                   ByVal isNullable As Boolean, _
                   ByVal validExtensions() As String, _
                   ByVal actions As ActionableFileExtension.ValidActionTypes)
      MyBase.New(name, isNullable)

      ' During construction no option field is set yet, so this returns the base collection and
      ' the given extensions are added to it. Setting an option field later can replace them.
      With Me.GetValidExtensionsInternal()
        For Each ext As String In validExtensions
          .Add(New ActionableFileExtension(ext, actions))
        Next
      End With
    End Sub

#End Region

#Region " Overriden "

#Disable Warning CA2000
    Public Overrides Function CreateAttachmentValue() As AttachmentValueBase
#Enable Warning CA2000
      Return New FileAttachmentValue(Me)
    End Function

#End Region

#Region " Properties "

    Public Property ValidFileExtensionsOptionField() As ValidFileExtensionsField
      Get
        Return Me.myValidFileExtensionsOptionField
      End Get
      Set(ByVal value As ValidFileExtensionsField)
        Me.myValidFileExtensionsOptionField = value
      End Set
    End Property
    Private myValidFileExtensionsOptionField As ValidFileExtensionsField

    ''' <summary>
    ''' If no option field is set, or the option is missing or Nothing, the base list is returned
    ''' unchanged. Otherwise the base list is cleared and refilled every time this runs. DBNull
    ''' leaves the list empty. A text value is split on ";", lower-cased and de-duplicated. Only
    ''' extensions with valid syntax that are not listed in DangerousExtensions are kept. For
    ''' example, "PDF;pdf;Doc" gives pdf and doc once each, provided both pass those checks.
    ''' </summary>
    Private Function GetValidExtensionsInternal() As ActionableFileExtensionCollection
      If Me.myValidFileExtensionsOptionField Is Nothing Then Return MyBase.ValidExtensions

      Dim [option] As OptionValue = DefaultObjects. _
                                   ApplicationDescription. _
                                   GeneralOptions(Me.myValidFileExtensionsOptionField.Name)
      If [option] Is Nothing OrElse [option].Value Is Nothing Then Return MyBase.ValidExtensions

      MyBase.ValidExtensions.Clear()
      If Convert.IsDBNull([option].Value) Then Return MyBase.ValidExtensions

      Dim allExtensions() As String = DirectCast([option].Value, String).Split(";"c)
      For Each ext As String In allExtensions.Select(Function(e As String) e.ToLower()).Distinct()
        If FileExtension.IsExtensionSyntaxValid(ext) AndAlso Me.DangerousExtensions(ext.ToLower()) Is Nothing Then
          MyBase.ValidExtensions.Add(New ActionableFileExtension(ext, ActionableFileExtension.ValidActionTypes.AllActions))
        End If
      Next
      Return MyBase.ValidExtensions
    End Function

    ''' <summary>
    ''' Reading this property rebuilds the list through GetValidExtensionsInternal, so it reflects
    ''' the option's current value.
    ''' </summary>
    Public Overrides ReadOnly Property ValidExtensions() As ActionableFileExtensionCollection
      Get
        Return Me.GetValidExtensionsInternal
      End Get
    End Property

#Region " IDataGateRichTyped Members "

    Protected Overrides ReadOnly Property DataGateRichTypeFullName(ByVal nullable As Boolean) As String
      Get
        Return "MiraRex.ApplicationCreator.FileAttachmentValue"
      End Get
    End Property

    Protected Overrides ReadOnly Property DataGateNewValueCode() As String
      Get
#Disable Warning CA2000
        ' Produces the same creation line as the bitmap field. The value is created through the
        ' field's CreateAttachmentValue and cast to FileAttachmentValue.
        Return String.Format(System.Globalization.CultureInfo.InvariantCulture, _
"        Return DirectCast(Fields.[{0}].[{1}].CreateAttachmentValue(), {2})", _
               Me.Parent.Name, _
               Me.Name, _
               Me.DataGateRichTypeFullName(False))
#Enable Warning CA2000
      End Get
    End Property

#Region " Conversion "

    Public Function ConvertToPoor(ByVal value As FileAttachmentValue) As Byte() Implements IDataGateRichTyped(Of Byte(), FileAttachmentValue).ConvertToPoor
      ' Missing and IsNull values both map to Nothing.
      If value Is Nothing OrElse value.IsNull Then Return Nothing

      Return value.Serialize()
    End Function

    Public Shadows Function ConvertToRich(ByVal value As Byte()) As FileAttachmentValue Implements IDataGateRichTyped(Of Byte(), FileAttachmentValue).ConvertToRich
      If value Is Nothing Then Return Nothing

      ' Created through the field so the value is tied to it before the bytes are loaded.
      Dim retval As FileAttachmentValue = DirectCast(Me.CreateAttachmentValue(), FileAttachmentValue)
      retval.Deserialize(value)
      Return retval
    End Function

#End Region

#End Region

#End Region

  End Class

End Namespace
