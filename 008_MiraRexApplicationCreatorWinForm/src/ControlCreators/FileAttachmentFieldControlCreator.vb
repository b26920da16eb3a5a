' Creates a file attachment control for a FileAttachmentField outside search dialogs and returns
' it through info bound to DatabaseValue. Editing is turned off when info is not editable.
Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.WinForms.StandardForms

Namespace ControlCreators

    Public Class FileAttachmentFieldControlCreator
        Inherits WinForms.ControlCreatorBase

        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> Public Overrides Sub CreateControl(ByVal info As WinForms.ControlCreatorInfo)
            If TypeOf info.Field Is FileAttachmentField AndAlso info.Usage <> ControlUsage.SearchDialog Then
                Dim MyFileAttachmentControl As New FileAttachmentControl
                With MyFileAttachmentControl
                    .Name = info.Field.Name
                    .Field = info.Field
                    .NoEdit = Not info.Editable
                    ' Scale first, so that the height copied into ExplicitHeight is the scaled
                    ' one.
                    VisualStyleForm.ScaleControlToScaleFactor(MyFileAttachmentControl)
                    info.ExplicitHeight = .Height
                End With
                info.Control = MyFileAttachmentControl
                info.AddLabel = True
                info.BoundProperty = "DatabaseValue"
            End If
        End Sub
    End Class

End Namespace
