Option Strict On
Option Explicit On
Option Infer Off

Namespace TableActionTypes
	''' <summary>
	''' <see cref="TypeTextIntoMicrosoftWord">TableAction</see> which types the textual representaiton
	''' of the selected <see cref="Field">Field's</see> content in a <see cref="System.Diagnostics.Process">running instance</see>
	''' of <see cref="Microsoft.Office.Interop.Word.Application"></see> (Microsoft Word).
	''' </summary>
	Public Class TypeFieldsIntoMicrosoftWord
		Inherits TypeTextIntoMicrosoftWord

		Public Sub New(ByVal field As Field)
			' field.Name is read before the builder's null check. The action name is "Type"
			' followed by the field name.
			MyBase.New("Type" & field.Name, New FieldContentTextBuilder(field))
			Me.FriendlyName = field.FriendlyName & " in Microsoft Word einfügen"
		End Sub

		''' <summary>
		''' friendlyNamePrefix stands in for a field's FriendlyName in the display name.
		''' </summary>
		Public Sub New(ByVal name As String, ByVal friendlyNamePrefix As String, ByVal fields As Field(), ByVal delimiters As String())
			MyBase.New(name, New FieldContentTextBuilder(fields, delimiters))
			Me.FriendlyName = friendlyNamePrefix & " in Microsoft Word einfügen"
		End Sub
	End Class
End Namespace
