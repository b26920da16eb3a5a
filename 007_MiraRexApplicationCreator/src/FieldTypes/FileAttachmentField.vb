Imports System.Globalization
Imports MiraRex.Utilities.IO
Imports MiraRex.Utilities.Xml


Namespace FieldTypes
  ''' <summary>
  ''' Represents a field that can contain attached files.
  ''' </summary>
  Public Class FileAttachmentField
    Inherits AttachmentField(Of Byte())
    Implements IDataGateRichTyped(Of Byte(), FileAttachmentValue)

#Region "Helpers"
    Private myValidFileExtensionsOptionField As ValidFileExtensionsField

    ' The ValidExtensions property is called by the core in each WriteSxxSetupScript() 
    ' method of the application description. Only one core thread does this at a time and 
    ' the script-writing methods are the only places where the option field system is used. 
    ' This means that the ValidExtensions property is called in a thread-safe order but, 
    ' being implementation code, we can't be sure that that remains the case so let's be safe.
    Private ReadOnly myGetValidExtensionsInternalLockObject As New Object()
    ''' <summary>
    ''' Brings the base collection in line with the option before returning it. Extensions the
    ''' option lists are added with all actions, and extensions it lacks are removed. Without an
    ''' option field, the collection is returned as it stands.
    ''' </summary>
    Private Function GetValidExtensionsInternal() As ActionableFileExtensionCollection
      ' No option field? Return unchanged collection
      If myValidFileExtensionsOptionField Is Nothing Then
        Return MyBase.ValidExtensions
      End If

      ' Serialize access
      SyncLock myGetValidExtensionsInternalLockObject
        ' Get option so we can read from it - this also populates the option value if
        ' necessary
        Dim validFileExtensions = DefaultObjects.ApplicationDescription.GeneralOptions(myValidFileExtensionsOptionField.Name)
        ' Does the option exist as expected?
        If validFileExtensions IsNot Nothing AndAlso validFileExtensions.Value IsNot Nothing Then
          ' Split at semicolons and convert to lower case. Also remove duplicates that may sneak in via new option value and config import.
          Dim validFileExtensionsList As New List(Of String)()
          ' A DBNull option leaves the list empty, so every extension is removed below.
          If Not Convert.IsDBNull(validFileExtensions.Value) Then
            ' Example: "PDF; doc;pdf;exe;" becomes pdf and doc: empty, invalid and dangerous
            ' extensions are skipped.
            validFileExtensionsList.AddRange(CStr(validFileExtensions.Value).Split(";"c).Select(Function(e) e.Trim().ToLower()).Where(Function(e) FileExtension.IsExtensionSyntaxValid(e) AndAlso DangerousExtensions(e) Is Nothing).Distinct())
          End If

          ' We now add the missing file extensions...
          Dim existingExtensionsList = MyBase.ValidExtensions.Select(Function(e) e.ExtensionWithoutDot.ToLower()).ToList()
          MyBase.ValidExtensions.AddRange(validFileExtensionsList.Except(existingExtensionsList).Select(Function(e) New ActionableFileExtension(e, ActionableFileExtension.ValidActionTypes.AllActions)))

          ' ...and remove the extra ones
          For Each extra In (From e In MyBase.ValidExtensions Where Not validFileExtensionsList.Contains(e.ExtensionWithoutDot.ToLower())).ToArray()
            MyBase.ValidExtensions.Remove(extra)
          Next
        End If
      End SyncLock

      ' Return the collection
      Return MyBase.ValidExtensions
    End Function
#End Region

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
      MyBase.New(name, isNullable)
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal validExtensions() As String, ByVal actions As ActionableFileExtension.ValidActionTypes)
      MyBase.New(name, isNullable)

      ' No option field can be assigned yet inside the constructor, so these extensions go
      ' straight into the base collection. Once an option field is set, the next read replaces
      ' them with the option's list, using all actions rather than the actions given here.
      With GetValidExtensionsInternal()
        For Each ext In validExtensions
          .Add(New ActionableFileExtension(ext, actions))
        Next
      End With
    End Sub

    Public Overrides Function CreateAttachmentValue() As AttachmentValueBase
      Return New FileAttachmentValue(Me)
    End Function

    Public Property ValidFileExtensionsOptionField() As ValidFileExtensionsField
      Get
        Return Me.myValidFileExtensionsOptionField
      End Get
      Set(ByVal value As ValidFileExtensionsField)
        Me.myValidFileExtensionsOptionField = value
      End Set
    End Property

    ''' <summary>
    ''' Every read re-synchronises with the current option value.
    ''' </summary>
    Public Overrides ReadOnly Property ValidExtensions() As ActionableFileExtensionCollection
      Get
        Return GetValidExtensionsInternal()
      End Get
    End Property

#Region "DataGate"
    Default Protected Overrides ReadOnly Property DataGateRichTypeFullName(ByVal nullable As Boolean) As String
      Get
        Return "MiraRex.ApplicationCreator.FileAttachmentValue"
      End Get
    End Property

    Protected Overrides ReadOnly Property DataGateNewValueCode() As String
      Get
        Return String.Format(CultureInfo.InvariantCulture, _
                              "        Return DirectCast(Fields.[{0}].[{1}].CreateAttachmentValue(), {2})", _
                              Me.Parent.Name, Me.Name, Me.DataGateRichTypeFullName(False))
      End Get
    End Property

    Public Function ConvertToPoor(ByVal value As FileAttachmentValue) As Byte() Implements IDataGateRichTyped(Of Byte(), FileAttachmentValue).ConvertToPoor
      If value Is Nothing OrElse value.IsNull Then
        Return Nothing
      Else
        Return value.Serialize
      End If
    End Function

    Public Function ConvertToRich(ByVal value As Byte()) As FileAttachmentValue Implements IDataGateRichTyped(Of Byte(), FileAttachmentValue).ConvertToRich
      If value Is Nothing Then
        Return Nothing
      Else
        Dim attachmentValue = CType(CreateAttachmentValue(), FileAttachmentValue)

        attachmentValue.Deserialize(value)

        Return attachmentValue
      End If
    End Function
#End Region

  End Class
End Namespace
