' Builds the editor control for an ArbitraryReferenceField and fills in layout and binding
' settings on the shared ControlCreatorInfo. A field of any other type leaves info untouched.
Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.WinForms.StandardForms

Namespace ControlCreators

    Public Class ArbitraryReferenceControlCreator
        Inherits WinForms.ControlCreatorBase

        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> Public Overrides Sub CreateControl(ByVal info As WinForms.ControlCreatorInfo)
            Dim MyField As ArbitraryReferenceField

            MyField = TryCast(info.Field, ArbitraryReferenceField)
            If MyField Is Nothing Then Exit Sub

            Dim MyArbitraryReferenceControl As ArbitraryReferenceControl
            MyArbitraryReferenceControl = New ArbitraryReferenceControl
            With MyArbitraryReferenceControl
                .Field = MyField
                .ClearVisible = MyField.IsNullable
                ' The browse button is shown and enabled only on data forms, while the clear
                ' button is shown only when the field accepts null.
                .BrowseVisible = info.Usage = ControlUsage.DataForm
                .BrowseEnabled = .BrowseVisible
            End With
            info.Control = MyArbitraryReferenceControl

            info.AddLabel = True
            info.AddShortcut = True
            info.AnchorRight = True
            info.BoundProperty = "DatabaseValue"
            ' Search is shown only when the caller marks the control editable, so read-only
            ' placements hide it.
            MyArbitraryReferenceControl.SearchVisible = info.Editable
            VisualStyleForm.ScaleControlToScaleFactor(MyArbitraryReferenceControl)
            info.WidthStyle = WinForms.ControlCreatorInfo.SizeStyle.Maximum
        End Sub
    End Class

End Namespace
