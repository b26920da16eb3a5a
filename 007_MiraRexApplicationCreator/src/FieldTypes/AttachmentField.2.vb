' Stores an attachment as a serialized byte array in a blob field, and uses a value object from
' the subclass's CreateAttachmentValue to read and write that array when validating, formatting or
' saving. When a field joins a table, it registers a single AttachmentEditModeHandler for that
' table. Before each save, that handler finds attachments still checked out for editing in added
' or modified rows and checks them back in; if that fails, the user chooses between retrying and
' discarding the edit. An extension is acceptable only if it is in ValidExtensions, allows the
' requested action and is not in DangerousExtensions.
Imports System.IO
Imports System.Globalization

Namespace FieldTypes

  Public MustInherit Class AttachmentFieldBase
    Inherits BlobField

    ''' <summary>
    ''' Only one handler is registered per table, because the handler itself walks every
    ''' AttachmentFieldBase in the table being saved; a second handler would process each
    ''' checked-out attachment twice.
    ''' </summary>
    Public Overrides Sub NotifyAddedToTable()
      MyBase.NotifyAddedToTable()
      For Each rule In Me.Parent.RowBasedBusinessRules
        ' If there is already an AttachmentEditModeHandler, there is no need to add another one
        ' (this also covers the addition of two or more Attachment fields in one (empty) onAdd
        ' call of the development workbench)
        If TypeOf rule Is AttachmentFieldBase.AttachmentEditModeHandler Then Return
      Next
      ' This handler monitors all attachment fields in the table
      Me.Parent.RowBasedBusinessRules.Add(New AttachmentEditModeHandler)
    End Sub

    Public Class AttachmentEditModeHandler
      Inherits RowBasedBusinessRuleBase

      <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")>
      Public Overrides Sub InterceptBeforeSave(args As RowBasedBusinessRuleBase.InterceptionArgs)
        MyBase.InterceptBeforeSave(args)
        ' Deleted and unchanged rows are skipped, so only rows that will actually be written get
        ' their attachments checked in.
        For Each row As DataRow In args.ChangedRows
          If row.RowState = DataRowState.Added Or row.RowState = DataRowState.Modified Then
            For Each field In args.TableToSave.Fields
              Dim attachmentField = TryCast(field, AttachmentFieldBase)
              If attachmentField IsNot Nothing Then
                Dim value = row(attachmentField.Name)
                If Not Convert.IsDBNull(value) Then
                  Dim av = attachmentField.CreateAttachmentValue
                  av.Deserialize(CType(value, Byte()))
                  If av.IsCheckedOut Then
                    Dim requestCancel As Boolean
                    ' The loop repeats the check-in as long as the confirmation answer is true. A
                    ' false answer cancels the checkout, writes the restored value back and ends
                    ' the loop, so the row is never saved while the attachment is still checked
                    ' out.
                    Do
                      Try
                        av.CheckInAfterEdit()
                        ' The row must receive the re-serialized value, because the checkout state
                        ' is part of the stored bytes; without this the saved row would still be
                        ' marked as checked out.
                        row(attachmentField.Name) = av.Serialize
                        requestCancel = False
                      Catch ex As Exception
                        requestCancel = args.Accessor.QueryConfirmation(
                          String.Format(CultureInfo.CurrentCulture, "Die für das Feld '{0}' der Datei '{1}' zum Bearbeiten temporär erstellte Datei '{2}' konnte nicht wieder gelesen werden ({3}).{4}{4}Falls die Datei noch geöffnet ist, schließen Sie sie und wählen Ja, oder wählen Sie Nein, um die Änderungen an der Datei zu verwerfen.",
                          attachmentField.FriendlyName, attachmentField.Parent.FriendlyName, av.CheckoutFileName, ex.Message, Environment.NewLine),
                          IUserInterfaceConnector.ConfirmationStyle.YesNo)
                        If Not requestCancel Then
                          av.CancelCheckout()
                          row(attachmentField.Name) = av.Serialize
                        End If
                      End Try
                    Loop While requestCancel
                  End If
                End If
              End If
            Next
          End If
        Next
      End Sub

    End Class

    Protected Sub New(name As String, isNullable As Boolean)
      MyBase.New(name, isNullable)
    End Sub

    ''' <summary>
    ''' Each call must return a fresh value object; every caller deserializes the field's bytes into
    ''' it and owns it.
    ''' </summary>
    Public MustOverride Function CreateAttachmentValue() As AttachmentValueBase

    ''' <summary>
    ''' Liste der vom Dateisystem als gefährlich eingeschätzten Extensions
    ''' </summary>
    Private _DangerousExtensions As FileExtensionCollection = FileExtensionCollection.CreateDangerousExtensionList()

    ''' <summary>
    ''' Liste der vom Dateisystem als gefährlich eingeschätzten Extensions
    ''' </summary>
    Public ReadOnly Property DangerousExtensions As FileExtensionCollection
      Get
        Return _DangerousExtensions
      End Get
    End Property

    ''' <summary>
    ''' Liste der zulässigen Extensions
    ''' </summary>
    Private _ValidExtensions As New ActionableFileExtensionCollection(False)

    ''' <summary>
    ''' Liste der zulässigen Extensions
    ''' </summary>
    Public Overridable ReadOnly Property ValidExtensions As ActionableFileExtensionCollection
      Get
        Return Me._ValidExtensions
      End Get
    End Property

    ''' <summary>
    ''' A dangerous extension is left out even when ValidExtensions allows the action. For example,
    ''' an extension in both lists never appears in the result, whatever action is requested.
    ''' </summary>
    Public Function GetAcceptableExtensionsWithoutDot(action As ActionableFileExtension.ValidActionTypes) As System.Collections.Specialized.StringCollection
      Dim result As New Specialized.StringCollection
      For Each validExtension In Me.ValidExtensions
        If validExtension.IsActionValid(action) AndAlso Me.DangerousExtensions(validExtension.ExtensionWithoutDot) Is Nothing Then
          result.Add(validExtension.ExtensionWithoutDot)
        End If
      Next
      Return result
    End Function

    ''' <summary>
    ''' Returns False for bad syntax, a dangerous extension or an extension missing from
    ''' ValidExtensions. Only when all of these checks pass does the extension's own action check
    ''' decide.
    ''' </summary>
    Public Function IsExtensionAcceptable([extension] As String, action As ActionableFileExtension.ValidActionTypes) As Boolean
      If FileExtension.IsExtensionSyntaxValid([extension]) Then
        Dim requestedExtension As New FileExtension([extension])
        If Me.DangerousExtensions(requestedExtension.ExtensionWithoutDot) Is Nothing Then
          Dim allowedExtension = Me.ValidExtensions(requestedExtension.ExtensionWithoutDot)
          If allowedExtension IsNot Nothing Then Return allowedExtension.IsActionValid(action)
        End If
      End If
      Return False
    End Function

    Public Function IsFileNameAcceptable(fileName As String, action As ActionableFileExtension.ValidActionTypes) As Boolean
      ' Path.GetExtension returns the extension with its dot, or an empty string for a name
      ' without one, and IsExtensionAcceptable judges whichever it gets.
      Return IsExtensionAcceptable(Path.GetExtension(fileName), action)
    End Function


    ''' <summary>
    ''' The value is unpacked only when the base check passed and the field is required. An
    ''' attachment that deserializes as empty then gets the same message the base class gives for
    ''' DBNull, so a required field cannot be satisfied by an empty attachment.
    ''' </summary>
    Public Overrides Function GetValueErrorMessage(value As Object) As String
      Dim errorMessage = MyBase.GetValueErrorMessage(value)
      If errorMessage.Length = 0 And Not Me.IsNullable Then
        ' Bei Pflichtfeldern zusätzlich prüfen, ob die Anlage leer ist
        Dim av = Me.CreateAttachmentValue
        av.Deserialize(CType(value, Byte()))
        If av.IsNull Then errorMessage = MyBase.GetValueErrorMessage(DBNull.Value)
      End If
      Return errorMessage
    End Function

    ''' <summary>
    ''' Formatiert einen direkt übergebenen Wert als String
    ''' </summary>
    ''' <param name="transaction">Datenbanktransaktion zum Datenbankzugriff oder Nothing, falls keine Datenbankzugriffe erforderlich sind.</param>
    ''' <param name="ignoreArbitraryRestrictions">Es sollen beliebige Restriktionen ignoriert werden.</param>
    ''' <param name="value">Der Wert.</param>
    ''' <returns>Der formatierte Wert.</returns>
    Public Overrides Function FormatValue(transaction As IDbTransaction, ignoreArbitraryRestrictions As Boolean, value As Object) As String
      ' Non-null values produce "Anlage <name>.<ext> vom <date>", with the file name taken from
      ' SourceFileName without its extension.
      If value Is Nothing OrElse Convert.IsDBNull(value) Then
        Return "(keine Anlage)"
      Else
        Dim av = Me.CreateAttachmentValue
        av.Deserialize(CType(value, Byte()))
        Dim result = String.Format("Anlage {0}.{1} vom {2}", Path.GetFileNameWithoutExtension(av.SourceFileName), av.ExtensionWithoutDot, av.ContentDate)
        ' The value object is disposed only if it implements IDisposable; the formatted string is
        ' built before that, so nothing is read after disposal.
        Dim d As IDisposable = TryCast(av, IDisposable)
        If d IsNot Nothing Then d.Dispose()
        Return result
      End If
    End Function


  End Class

  ''' <summary>
  ''' Passes the name and nullability through to AttachmentFieldBase and adds no members of its own.
  ''' </summary>
  Public MustInherit Class AttachmentField(Of TContent)
    Inherits AttachmentFieldBase


    Protected Sub New(name As String, isNullable As Boolean)
      MyBase.New(name, isNullable)
    End Sub

  End Class

End Namespace
