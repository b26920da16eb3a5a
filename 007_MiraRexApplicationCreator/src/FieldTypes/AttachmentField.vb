Imports System.Globalization
Imports System.Diagnostics.CodeAnalysis

Namespace FieldTypes

  ''' <summary>
  ''' Represents a blob field which contains an attachment
  ''' and the manner how attachments and the according clients
  ''' cope with such attachments. This includes conrolling
  ''' (common) UI elements and controlling how attachment contens
  ''' is handled on the client.
  ''' </summary>
  ''' <remarks>This syntetic field provides tweaking the actual
  ''' application internal relevant informations according to the
  ''' attachment storage and the according client implementation.</remarks>
  Partial Public MustInherit Class AttachmentFieldBase
    Inherits BlobField

    Public Overrides Sub NotifyAddedToTable()
      MyBase.NotifyAddedToTable()

      ' One handler per table is enough, because it walks every attachment field of the table
      ' being saved. A second attachment field must not add another handler.
      For Each rowBasedBusinessRule As RowBasedBusinessRuleBase In Parent.RowBasedBusinessRules
        If TypeOf rowBasedBusinessRule Is AttachmentEditModeHandler Then Return
      Next
      Parent.RowBasedBusinessRules.Add(New AttachmentEditModeHandler)
    End Sub

    Protected Sub New(ByVal name As String, ByVal isNullable As Boolean)
      MyBase.New(name, isNullable)
    End Sub

#Region " DangerousExtensions "

    ''' <preliminary/>
    ''' <summary>
    ''' Gets a list of file extensions which are considered dangerous and therefore
    ''' in general not allowed to store.
    ''' </summary>
    Public ReadOnly Property DangerousExtensions() As FileExtensionCollection
      Get
        Return Me._DangerousExtensions
      End Get
    End Property
    ''' <summary>
    ''' Each field gets its own list, filled by CreateDangerousExtensionList.
    ''' </summary>
    Private ReadOnly _DangerousExtensions As FileExtensionCollection = FileExtensionCollection.CreateDangerousExtensionList()

#End Region

#Region " ValidExtensions "

    ''' <preliminary/>
    ''' <summary>
    ''' Gets a list of file extensions considered valid according
    ''' to their valid actions.
    ''' </summary>
    Public Overridable ReadOnly Property ValidExtensions() As ActionableFileExtensionCollection
      Get
        Return Me._ValidExtensions
      End Get
    End Property
    ''' <summary>
    ''' Each field gets its own list. ValidExtensions is overridable, so a derived field can return
    ''' a different list.
    ''' </summary>
    Private ReadOnly _ValidExtensions As New ActionableFileExtensionCollection(False)

    ''' <summary>
    ''' Returns a collection of all acceptable extensions (note: 
    ''' dangerous extensions are never returned even if the code
    ''' runs into a bug).
    ''' </summary>
    Public Function GetAcceptableExtensionsWithoutDot(ByVal action As ActionableFileExtension.ValidActionTypes) As Specialized.StringCollection
      Dim result As New Specialized.StringCollection

      For Each ext As ActionableFileExtension In ValidExtensions
        ' An extension on the dangerous list is left out even when the valid list allows it for
        ' this action.
        If ext.IsActionValid(action) AndAlso DangerousExtensions(ext.ExtensionWithoutDot) Is Nothing Then
          result.Add(ext.ExtensionWithoutDot)
        End If
      Next

      Return result
    End Function

#End Region

    Public Function IsExtensionAcceptable(ByVal extension As String, ByVal action As ActionableFileExtension.ValidActionTypes) As Boolean
      ' False for bad syntax, for a dangerous extension, for an extension not in the valid list,
      ' or for one listed without this action.
      If FileExtension.IsExtensionSyntaxValid(extension) Then
        Dim ext As New FileExtension(extension)
        If DangerousExtensions(ext.ExtensionWithoutDot) Is Nothing Then
          Dim permission As ActionableFileExtension = ValidExtensions(ext.ExtensionWithoutDot)
          If permission IsNot Nothing Then Return permission.IsActionValid(action)
        End If
      End If

      Return False
    End Function

    Public Function IsFileNameAcceptable(ByVal fileName As String, ByVal action As ActionableFileExtension.ValidActionTypes) As Boolean
      Return IsExtensionAcceptable(IO.Path.GetExtension(fileName), action)
    End Function

    Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
      Dim result As String = MyBase.GetValueErrorMessage(value)
      ' Applies only to required fields that passed the base check. A stored attachment whose
      ' content is null counts as missing and gets the same message as DBNull.
      If result.Length = 0 And Not IsNullable Then
        ' Check whether the attachment is empty
        Dim newAttachment As AttachmentValueBase = CreateAttachmentValue()
        newAttachment.Deserialize(DirectCast(value, Byte()))

        If newAttachment.IsNull Then
          result = MyBase.GetValueErrorMessage(DBNull.Value)
        End If
      End If

      Return result
    End Function

    Public Overrides Function FormatValue(ByVal transaction As System.Data.IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal value As Object) As String
      If value Is Nothing OrElse Convert.IsDBNull(value) Then
        Return "(keine Anlage)"
      Else
        Dim newAttachment As AttachmentValueBase = CreateAttachmentValue()
        newAttachment.Deserialize(DirectCast(value, Byte()))

        ' Example: "Anlage Report.pdf vom " followed by the content date. The extension comes from
        ' the attachment, not from SourceFileName.
        Dim result As String = String.Format("Anlage {0}.{1} vom {2}", IO.Path.GetFileNameWithoutExtension(newAttachment.SourceFileName), newAttachment.ExtensionWithoutDot, newAttachment.ContentDate)
        ' Only attachment values that implement IDisposable are disposed.
        Dim disposable As IDisposable = TryCast(newAttachment, IDisposable)
        If disposable IsNot Nothing Then disposable.Dispose()
        Return result
      End If
    End Function

#Region " EditModeHandler "

    Public Class AttachmentEditModeHandler
      Inherits RowBasedBusinessRuleBase

      Public Sub New()
      End Sub

#Region " InterceptBeforeSave "

      <SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
      Public Overrides Sub InterceptBeforeSave(ByVal args As MiraRex.ApplicationCreator.RowBasedBusinessRuleBase.InterceptionArgs)
        MyBase.InterceptBeforeSave(args)

        For Each [row] As DataRow In args.ChangedRows
          ' Only added and modified rows can hold an edited attachment; deleted rows are skipped.
          If [row].RowState = DataRowState.Added Or [row].RowState = DataRowState.Modified Then
            For Each currentField As Field In args.TableToSave.Fields
              Dim currentAttachmentField As AttachmentFieldBase = TryCast(currentField, AttachmentFieldBase)
              If currentAttachmentField IsNot Nothing Then
                Dim value As Object = [row].Item(currentAttachmentField.Name)
                If Not Convert.IsDBNull(value) Then
                  Dim newAttachment As AttachmentValueBase = currentAttachmentField.CreateAttachmentValue()
                  newAttachment.Deserialize(DirectCast(value, Byte()))
                  ' A checked-out attachment was edited in a temporary file. Its content is read
                  ' back so that the saved bytes match the file.
                  If newAttachment.IsCheckedOut Then
                    Dim repeatTry As Boolean
                    Do
                      Try
                        ' try to read the file and update the byte array.
                        ' this is important for data which is subjected to audit trail logging.
                        newAttachment.CheckInAfterEdit()
                        [row].Item(currentAttachmentField.Name) = newAttachment.Serialize()
                        repeatTry = False
                      Catch ex As Exception    ' catching general exceptions to be generic against attachment storage specifics
                        ' Yes repeats the read, for example after the user has closed the file. No
                        ' leaves the loop.
                        repeatTry = args.Accessor.QueryConfirmation(String.Format(CultureInfo.CurrentCulture, "Die für das Feld '{0}' der Datei '{1}' zum Bearbeiten temporär erstellte Datei '{2}' konnte nicht wieder gelesen werden ({3}).{4}{4}" & _
                                                                                     "Falls die Datei noch geöffnet ist, schließen Sie sie und wählen Ja, oder wählen Sie Nein, um die Änderungen an der Datei zu verwerfen.", _
                                                                              currentAttachmentField.FriendlyName, _
                                                                              currentAttachmentField.Parent.FriendlyName, _
                                                                              newAttachment.CheckoutFileName, _
                                                                              ex.Message, _
                                                                              System.Environment.NewLine), _
                                                                          IUserInterfaceConnector.ConfirmationStyle.YesNo)
                        If Not repeatTry Then
                          ' The value is serialized again after the cancel, so the row stores the
                          ' attachment as it is after cancelling, not the checked-out state it was
                          ' read with.
                          newAttachment.CancelCheckout()
                          [row].Item(currentAttachmentField.Name) = newAttachment.Serialize()
                        End If
                      End Try
                    Loop While repeatTry
                  End If
                End If
              End If
            Next
          End If
        Next
      End Sub

#End Region

    End Class

#End Region

  End Class

  Public MustInherit Class AttachmentField(Of TContent)
    Inherits AttachmentFieldBase

    ''' <preliminary/>
    ''' <summary>
    ''' Creates a new attachment blob field.
    ''' </summary>
    Protected Sub New(ByVal name As String, ByVal isNullable As Boolean)
      MyBase.New(name, isNullable)
    End Sub

  End Class

End Namespace
