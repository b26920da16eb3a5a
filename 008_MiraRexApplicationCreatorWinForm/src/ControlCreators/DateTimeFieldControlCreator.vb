' Turns a DateTimeField into a DataDateTimePicker. The picker gets the field's name, its optional
' date limits, edit state, usage and nullability, is scaled, and is then handed back through info
' together with the label, binding and width settings. Fields of other types leave info unchanged.
Imports System.Diagnostics.CodeAnalysis

Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.WinForms.DataControls
Imports MiraRex.WinForms.StandardForms

Namespace ControlCreators
    ''' <summary>
    ''' Creates data edit controls for <see cref="DateTimeField"/> fields.
    ''' </summary>
    Public Class DateTimeFieldControlCreator
        Inherits ControlCreatorBase

        ''' <summary>
        ''' Creates the control.
        ''' </summary>
        <SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
        Public Overrides Sub CreateControl(ByVal info As ControlCreatorInfo)
            Dim field As DateTimeField

            field = TryCast(info.Field, DateTimeField)
            If field IsNot Nothing Then
                Dim control As New DataDateTimePicker

                With control
                    .Name = field.Name
                    .Field = info.Field

                    ' Limits are applied only when the field defines them; otherwise the picker
                    ' keeps its own default range.
                    If field.HasMinValue Then
                        .MinDate = field.MinValue
                    End If

                    If field.HasMaxValue Then
                        .MaxDate = field.MaxValue
                    End If

                    .NoEdit = Not info.Editable
                    .Usage = field.Usage
                    ' Search dialogs always get a nullable picker, even for a non-nullable field.
                    .IsNullable = info.Field.IsNullable Or (info.Usage = ControlUsage.SearchDialog)
                End With

                VisualStyleForm.ScaleControlToScaleFactor(control)
                info.WidthStyle = ControlCreatorInfo.SizeStyle.Control
                info.Control = control
                info.AddLabel = True
                info.BoundProperty = "DatabaseValue"
            End If
        End Sub
    End Class
End Namespace
