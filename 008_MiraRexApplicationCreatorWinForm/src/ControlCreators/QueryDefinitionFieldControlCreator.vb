' Creates the editor for ad-hoc analysis query definition fields outside search dialogs. The
' control is scaled before its name, field and edit state are set. The info object is asked for a
' label, DatabaseValue binding and maximum width.
Imports MiraRex.ApplicationCreator.WinForms.DataControls
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.WinForms.StandardForms

Namespace ControlCreators
Public Class QueryDefinitionFieldControlCreator
    Inherits ControlCreatorBase

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
    Public Overrides Sub CreateControl(ByVal info As ControlCreatorInfo)

        ' In a search dialog this creator produces nothing even for a matching field, so
        ' info.Control is not set here.
        If TypeOf info.Field Is AdHocAnalysisQueryDefinitionField AndAlso info.Usage <> ControlUsage.SearchDialog Then
            Dim Control As New AdHocAnalysisQueryDefinitionFieldControl
            With Control

                VisualStyleForm.ScaleControlToScaleFactor(CType(Control, System.Windows.Forms.Control))

                .Name = info.Field.Name
                .Field = info.Field
                .NoEdit = Not info.Editable
                info.WidthStyle = ControlCreatorInfo.SizeStyle.Maximum
            End With
            info.Control = Control
            info.AddLabel = True
            info.BoundProperty = "DatabaseValue"
        End If

    End Sub

End Class
End Namespace
