' Turns a PhoneNumberField into a PhoneNumberTextBox, copying name, maximum length and editability
' and scaling it. It then tells the info object to add a label, bind through DatabaseValue and use
' the maximum width.
Imports MiraRex.ApplicationCreator.WinForms.DataControls
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.WinForms.StandardForms

Namespace ControlCreators
Public Class PhoneNumberFieldControlCreator
	Inherits ControlCreatorBase

	<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
	Public Overrides Sub CreateControl(ByVal info As ControlCreatorInfo)

		' Any other field type leaves info unchanged, so nothing is created.
		If TypeOf info.Field Is PhoneNumberField Then
			Dim StringField As PhoneNumberField = CType(info.Field, PhoneNumberField)
			Dim TextBox As PhoneNumberTextBox
			TextBox = New PhoneNumberTextBox
			With TextBox
				.Name = info.Field.Name
				.MaxLength = StringField.MaxLength
				.NoEdit = Not info.Editable
				.Field = StringField
				VisualStyleForm.ScaleControlToScaleFactor(CType(TextBox, System.Windows.Forms.Control))
			End With
			info.Control = TextBox
			info.AddLabel = True
			info.BoundProperty = "DatabaseValue"
			info.WidthStyle = ControlCreatorInfo.SizeStyle.Maximum
		End If

	End Sub

End Class
End Namespace
