' Builds a DataTextBox for string fields and shapes it from the field's alignment and an optional
' StringFieldLayoutHint. CreateControl passes the field's MaxLength to CreateTextControl, which
' creates the box and hands it to ConfigureTextControl. Derived creators can call either protected
' method with their own length or box. The finished box is always reported with a label,
' DatabaseValue binding and maximum width.
Imports MiraRex.ApplicationCreator.WinForms.DataControls
Imports MiraRex.ApplicationCreator.WinForms.Hints
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.WinForms.StandardForms

Namespace ControlCreators
Public Class StringFieldControlCreator
	Inherits ControlCreatorBase

	Public Const DefaultPasswordChar As Char = "*"c


	''' <summary>
	''' Settings are applied in order: name and limits, then field alignment, then hint values, then
	''' scaling. Because the hint's TextAlign is applied after the alignment switch, it overrides
	''' the field alignment whenever a hint exists.
	''' </summary>
	Protected Sub ConfigureTextControl(textBox As DataTextBox, ByVal info As ControlCreatorInfo, ByVal maxLength As Integer)

		With textBox
			.Name = info.Field.Name
			.MaxLength = maxLength
			.NoEdit = Not info.Editable
			Dim Hint As StringFieldLayoutHint = StringFieldLayoutHint.Find(info.Field.Hints)
			.Field = info.Field
            Select Case .Field.Alignment
                Case FieldAlignment.Left
                    .TextAlign = System.Windows.Forms.HorizontalAlignment.Left
                Case FieldAlignment.Center
                    .TextAlign = System.Windows.Forms.HorizontalAlignment.Center
                Case FieldAlignment.Right
                    .TextAlign = System.Windows.Forms.HorizontalAlignment.Right
            End Select
            If Hint IsNot Nothing Then
				.AcceptsReturn = Hint.AcceptsReturn
				.AcceptsTab = Hint.AcceptsTab
				.CharacterCasing = Hint.CharacterCasing
				If Hint.UseFixedFont Then
					' A fixed-font hint switches to the generic monospace family and drops the
					' current style. For example, a 9-point font with factor 1.5 becomes
					' 13.5-point monospace.
					.Font = New System.Drawing.Font(Drawing.FontFamily.GenericMonospace, CType(.Font.Size * Hint.FontScaleFactor, Single))
				ElseIf Hint.FontScaleFactor <> 1 Then
					.Font = New System.Drawing.Font(.Font.Name, CType(.Font.Size * Hint.FontScaleFactor, Single), .Font.Style)
				End If
				' Arbeitsweise speziell für Suchmasken bei String-Feldern ab Version 7.0:
				' In Suchmasken wird ein einzeiliges Textfeld erzeugt, d.h. die Eigenschaft Multiline bleibt false,
				' statt wie normal auf true gesetzt zu werden. Zusätzlich wird in Suchmasken die Eigenschaft
				' WordWrap auf false gesetzt.
				If (Hint.DisplayLines > 1) And (info.Usage <> ControlUsage.SearchDialog) Then
					' Height is multiplied by the line count before scaling; for example, a
					' 20-pixel box with three display lines becomes 60 pixels.
					.Height = .Height * Hint.DisplayLines
					.Multiline = True
					If Hint.WordWrap Then
						.ScrollBars = Windows.Forms.ScrollBars.Vertical
					Else
						.ScrollBars = Windows.Forms.ScrollBars.Both
					End If
				End If
				If Hint.PasswordStyle Then
					.PasswordChar = DefaultPasswordChar
				End If
				.TextAlign = Hint.TextAlign
				.WordWrap = Hint.WordWrap And (info.Usage <> ControlUsage.SearchDialog)
				' Maximal height only takes effect on data forms; for other usages this part of
				' the hint is ignored.
				If Hint.UseMaximalHeight Then
					If info.Usage = ControlUsage.DataForm Then
						.Multiline = True
						info.HeightStyle = ControlCreatorInfo.SizeStyle.Maximum
					End If
				End If
			End If

			VisualStyleForm.ScaleControlToScaleFactor(CType(textBox, System.Windows.Forms.Control))

		End With
		info.Control = textBox
		info.AddLabel = True
		info.BoundProperty = "DatabaseValue"
		info.WidthStyle = ControlCreatorInfo.SizeStyle.Maximum
	End Sub
	<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
	Protected Sub CreateTextControl(ByVal info As ControlCreatorInfo, ByVal maxLength As Integer)
		ConfigureTextControl(New DataTextBox, info, maxLength)
	End Sub

	Public Overrides Sub CreateControl(ByVal info As ControlCreatorInfo)

		If TypeOf info.Field Is StringField Then
			CreateTextControl(info, DirectCast(info.Field, StringField).MaxLength)
		End If

	End Sub

End Class
End Namespace
