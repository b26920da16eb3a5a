Imports MiraRex.ApplicationCreator.WinForms.DataControls
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.WinForms.StandardForms

Namespace ControlCreators
Public Class BooleanFieldControlCreator
    Inherits ControlCreatorBase


    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
    Public Overrides Sub CreateControl(ByVal info As ControlCreatorInfo)

        ' Other field types leave info unchanged.
        If TypeOf info.Field Is BooleanField Then
            Dim Control As New DataCheckBox
            With Control
                .Name = info.Field.Name
                ' Arbeitsweise speziell für Suchmasken bei Boolean-Feldern ab Version 7.0:
                ' Andere Suchkriterien als "muss zutreffen" (true) oder "darf nicht zutteffen" (false) werden
                ' als Boolean? behandelt, d.h. es gibt eine Einstellung die das Kriterium "darf zutreffen oder
                ' nicht zutreffen" beinhaltet. Der damit festgelegte Wert wird als Nothing-Wert zugewiesen.
                .ThreeState = (info.Usage = ControlUsage.SearchDialog)
                ' In search dialogs the caption is set only when no preceding labels are assumed.
                If info.Usage <> ControlUsage.SearchDialog OrElse info.AssumeNoPrecedingLabels Then
                    .Text = info.Field.FriendlyName
                End If
                .NoEdit = Not info.Editable
                .Field = info.Field

                ' The width is set after scaling. It is the text width plus the width of a default
                ' CheckBox, and it replaces the scaled width.
                VisualStyleForm.ScaleControlToScaleFactor(CType(Control, System.Windows.Forms.Control))

                Using CheckBox As New System.Windows.Forms.CheckBox
                    .Width = ControlCreatorBase.TextControlWidth(.Text) + CheckBox.Width
                End Using

            End With
            info.WidthStyle = ControlCreatorInfo.SizeStyle.Control
            info.Control = Control
            ' A shortcut is added only for editable fields.
            info.AddShortcut = info.Editable
            ' This binds Checked, not DatabaseValue like the text creators.
            info.BoundProperty = "Checked"
        End If

    End Sub

End Class
End Namespace
