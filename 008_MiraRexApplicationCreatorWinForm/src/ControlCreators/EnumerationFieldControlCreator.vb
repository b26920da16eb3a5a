' Chooses between a drop-down list and a group of radio buttons or buttons for enumeration fields,
' driven by an optional EnumerationFieldLayoutHint. The combo box binds directly to the field's
' entries through Value and FriendlyName. The radio group is built between StartLayout and
' FinishLayout, with one entry per enumeration value plus an optional null entry, and binds to
' SelectedDBIndex. Both paths scale the control before handing it back through info.
Imports System.Diagnostics.CodeAnalysis

Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.WinForms.DataControls
Imports MiraRex.ApplicationCreator.WinForms.Hints
Imports MiraRex.WinForms.StandardForms

Namespace ControlCreators
    ''' <summary>
    ''' Creates data edit controls for <see cref="EnumerationField"/> fields.
    ''' </summary>
    Public Class EnumerationFieldControlCreator
        Inherits ControlCreatorBase

        ''' <summary>
        ''' Creates the control.
        ''' </summary>
        <SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
        Public Overrides Sub CreateControl(ByVal info As ControlCreatorInfo)
            Dim hint As EnumerationFieldLayoutHint
            Dim style As EnumerationFieldLayoutHint.LayoutStyle

            If TypeOf info.Field Is EnumerationField Then
                hint = EnumerationFieldLayoutHint.Find(info.Field.Hints)
                ' Search dialogs always use the combo box whatever the hint says, and so does a
                ' field with no hint. The radio branch below therefore runs only with a non-null
                ' hint.
                If (hint Is Nothing) Or (info.Usage = ControlUsage.SearchDialog) Then
                    style = EnumerationFieldLayoutHint.LayoutStyle.ComboBox
                Else
                    style = hint.Style
                End If

                info.WidthStyle = ControlCreatorInfo.SizeStyle.Maximum

                If style = EnumerationFieldLayoutHint.LayoutStyle.ComboBox Then
                    Dim comboBox As New DataEnumerationComboBox

                    With comboBox
                        .Name = info.Field.Name
                        .DropDownStyle = ComboBoxStyle.DropDownList
                        .NoEdit = Not info.Editable
                        .DataSource = CType(info.Field, EnumerationField).Entries
                        .ValueMember = "Value"
                        .DisplayMember = "FriendlyName"
                        .Field = info.Field
                        .Field = CType(info.Field, EnumerationField)
                        ' In search dialogs the combo box is always nullable, independent of the
                        ' field.
                        .IsAlwaysNullable = (info.Usage = ControlUsage.SearchDialog)
                    End With

                    VisualStyleForm.ScaleControlToScaleFactor(comboBox)
                    info.Control = comboBox
                    info.AddLabel = True
                    info.BoundProperty = "DatabaseValue"
                Else
                    Dim radioGroup As New DataEnumerationRadioGroup

                    With radioGroup
                        .Name = info.Field.Name
                        .Text = info.Field.FriendlyName
                        .NoEdit = Not info.Editable
                        .TabStop = True
                        ' The three flags come from the style. The first is true only for
                        ' RadioButtonsVertical, the second for either auto-sized horizontal style,
                        ' and the third for either button style, so ButtonsHorizontalAutoSized
                        ' sets both the second and the third.
                        .StartLayout(style = EnumerationFieldLayoutHint.LayoutStyle.RadioButtonsVertical,
                            (style = EnumerationFieldLayoutHint.LayoutStyle.RadioButtonsHorizontalAutoSized) Or
                            (style = EnumerationFieldLayoutHint.LayoutStyle.ButtonsHorizontalAutoSized),
                            (style = EnumerationFieldLayoutHint.LayoutStyle.ButtonsHorizontalEquallySized) Or
                            (style = EnumerationFieldLayoutHint.LayoutStyle.ButtonsHorizontalAutoSized))
                    End With

                    ' The null entry is added first, so DBNullIndex 0 points at it and the field's
                    ' own entries start at index 1.
                    If hint.HasNullText Then
                        radioGroup.AddEntry(info.Field.Name & "NullValue", hint.NullText, String.Empty, Nothing)
                        radioGroup.DBNullIndex = 0
                    End If

                    For Each entry As EnumerationField.Entry In CType(info.Field, EnumerationField).Entries
                        ' Each sub-control is named after the field name plus the entry name. The
                        ' icon is the image of the entry's first icon hint, or Nothing when the
                        ' entry has none.
                        radioGroup.AddEntry(info.Field.Name & entry.Name, entry.FriendlyName, entry.Description,
                            entry.Hints.OfType(Of EnumerationFieldEntryIconHint)().FirstOrDefault()?.Image)
                    Next

                    With radioGroup
                        .FinishLayout()
                        .Field = info.Field
                    End With

                    VisualStyleForm.ScaleControlToScaleFactor(radioGroup)
                    ' The height is read after scaling, so the layout reserves the scaled size.
                    info.ExplicitHeight = radioGroup.Height
                    info.Control = radioGroup
                    info.BoundProperty = "SelectedDBIndex"
                    info.AddSubControlShortcuts = True
                End If
            End If
        End Sub
    End Class
End Namespace
