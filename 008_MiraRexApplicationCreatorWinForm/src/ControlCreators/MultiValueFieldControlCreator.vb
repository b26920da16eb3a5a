Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.WinForms.StandardForms

Namespace ControlCreators

    Public Class MultiValueFieldControlCreator
        Inherits WinForms.ControlCreatorBase

        ''' <summary>
        ''' The new control is stored in info.Control and not disposed here, because info takes
        ''' ownership of it; that is why the CA2000 warning is suppressed.
        ''' </summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> Public Overrides Sub CreateControl(ByVal info As WinForms.ControlCreatorInfo)
            Dim MyField As MultiValueField

            MyField = TryCast(info.Field, MultiValueField)
            ' For any other field type the method exits before changing info, including AddLabel.
            If MyField Is Nothing Then Exit Sub

            ' Every multi-value field that reaches this point gets a label. The editable flag does
            ' not change this.
            info.AddLabel = True

            Dim MultiValueFieldControl As MultiValueFieldControl
            MultiValueFieldControl = New MultiValueFieldControl
            With MultiValueFieldControl
                .Field = info.Field
                .Name = info.Field.Name
                .NoEdit = Not info.Editable
                ' The clear button is shown only when the field can be edited.
                .ClearVisible = info.Editable
            End With
            ' Data binding uses the control's DatabaseValue property. Each reference control in
            ' the reference creator binds to the same property name.
            info.BoundProperty = "DatabaseValue"
            VisualStyleForm.ScaleControlToScaleFactor(MultiValueFieldControl)

            ' Scaling has already run by this line. The control is handed to info last, with the
            ' maximum width style.
            info.WidthStyle = WinForms.ControlCreatorInfo.SizeStyle.Maximum
            info.Control = MultiValueFieldControl
        End Sub
    End Class

End Namespace
