Option Strict On
Option Explicit On
Option Infer Off

Namespace TableActionTypes
	''' <summary>
	''' <see cref="TableActionBase">TableAction</see> class to copy the contents of
	''' <see cref="Field">Fields</see> to the Clipboard (to paste it into some other location).
	''' </summary>
	Public Class CopyFieldsToClipboard
		Inherits CopyTextToClipboard

		Public Sub New(ByVal field As Field)
			' field.Name is read here before FieldContentTextBuilder checks for null. The action
			' name is "Copy" followed by the field name.
			MyBase.New("Copy" & field.Name, New FieldContentTextBuilder(field))
			Me.FriendlyName = field.FriendlyName & " kopieren"
		End Sub

		''' <summary>
		''' name must be given explicitly here, since no single field supplies it.
		''' </summary>
		Public Sub New(ByVal name As String, ByVal friendlyNamePrefix As String, ByVal fields As Field(), ByVal delimiters As String())
			MyBase.New(name, New FieldContentTextBuilder(fields, delimiters))
			Me.FriendlyName = friendlyNamePrefix & " kopieren"
		End Sub
	End Class
End Namespace
