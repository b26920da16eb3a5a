' Builds a DataTimeSpanTickTextBox for time span tick fields that are not server-determined. It
' gives the box the field's name, edit state and field, scales it, and returns it through info
' with a label and the DatabaseValue binding; other fields leave info unchanged.
Imports System.Diagnostics.CodeAnalysis

Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.WinForms.DataControls
Imports MiraRex.WinForms.StandardForms

Namespace ControlCreators
    ''' <summary>
    ''' Creates data edit controls for <see cref="TimeSpanTickField"/> fields.
    ''' </summary>
    Public Class TimeSpanTickFieldControlCreator
        Inherits NumericFieldControlCreator

        ''' <summary>
        ''' Creates the control.
        ''' </summary>
        <SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
        Public Overrides Sub CreateControl(ByVal info As ControlCreatorInfo)
            Dim field As TimeSpanTickField

            field = TryCast(info.Field, TimeSpanTickField)
            If (field IsNot Nothing) AndAlso (Not info.Field.IsServerDetermined) Then
                Dim control As New DataTimeSpanTickTextBox

                With control
                    .Name = field.Name
                    .NoEdit = Not info.Editable
                    .Field = info.Field
                End With

                VisualStyleForm.ScaleControlToScaleFactor(control)
                info.Control = control
                info.AddLabel = True
                info.BoundProperty = "DatabaseValue"
                ' The width comes from the field's formatted range plus one control height, so 6
                ' characters at factor 1 and height 20 give 80.
                info.ExplicitWidth = CalculatedWidth(field) + control.Height
            End If
        End Sub
    End Class
End Namespace
