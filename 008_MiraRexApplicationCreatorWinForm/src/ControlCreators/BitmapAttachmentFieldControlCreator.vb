' Creates a picture attachment control for a BitmapAttachmentField and reports its scaled height
' and DatabaseValue binding back through info. It picks an editable or a read-only control class
' according to info.Editable. Search dialogs and other field types get no control, and info is
' left as it was.
Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.WinForms.StandardForms

Namespace ControlCreators

    Public Class BitmapAttachmentFieldControlCreator
        Inherits WinForms.ControlCreatorBase

        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> Public Overrides Sub CreateControl(ByVal info As WinForms.ControlCreatorInfo)
            ' Search dialogs are skipped here, so info.Control stays unset for them.
            If TypeOf info.Field Is BitmapAttachmentField AndAlso info.Usage <> ControlUsage.SearchDialog Then
                If info.Editable Then
                    Dim BitmapAttachmentControlEditable As BitmapAttachmentControl
                    BitmapAttachmentControlEditable = New BitmapAttachmentControl
                    With BitmapAttachmentControlEditable
                        .Name = info.Field.Name
                        .Field = info.Field
                        ' Inside this branch Editable is True, so NoEdit is always False here; in
                        ' the Else branch it is always True.
                        .NoEdit = Not info.Editable
                        ' Scaling runs before the height is read, so ExplicitHeight carries the
                        ' scaled size rather than the designer size.
                        VisualStyleForm.ScaleControlToScaleFactor(BitmapAttachmentControlEditable)
                        info.ExplicitHeight = .Height
                    End With
                    info.Control = BitmapAttachmentControlEditable

                Else
                    Dim BitmapAttachmentControlReadOnly As ReadOnlyBitmapAttachmentControl
                    BitmapAttachmentControlReadOnly = New ReadOnlyBitmapAttachmentControl
                    With BitmapAttachmentControlReadOnly
                        .Name = info.Field.Name
                        .Field = info.Field
                        .NoEdit = Not info.Editable
                        VisualStyleForm.ScaleControlToScaleFactor(BitmapAttachmentControlReadOnly)
                        info.ExplicitHeight = .Height
                    End With
                    info.Control = BitmapAttachmentControlReadOnly
                End If

                info.AddLabel = True
                info.BoundProperty = "DatabaseValue"
            End If
        End Sub
    End Class

End Namespace
