' Creates a DataNumericUpDown(Of Long) for long integer fields that are not server-determined;
' other fields leave info unchanged. The control gets its name, edit state, format string and the
' field's range, is scaled, and is handed back through info with a label, the DatabaseValue
' binding and an explicit width.
Imports System.Diagnostics.CodeAnalysis

Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.WinForms.DataControls
Imports MiraRex.WinForms.StandardForms

Namespace ControlCreators
    ''' <summary>
    ''' Creates data edit controls for <see cref="LongIntegerField"/> fields.
    ''' </summary>
    Public Class LongIntegerFieldControlCreator
        Inherits NumericFieldControlCreator

        ''' <summary>
        ''' Creates the control.
        ''' </summary>
        <SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
        Public Overrides Sub CreateControl(ByVal info As ControlCreatorInfo)
            Dim field As LongIntegerField

            field = TryCast(info.Field, LongIntegerField)
            If (field IsNot Nothing) AndAlso (Not info.Field.IsServerDetermined) Then
                Dim control As New DataNumericUpDown(Of Long)

                With control
                    .Name = field.Name
                    .Field = info.Field
                    .NoEdit = Not info.Editable
                    .FormatString = info.Field.FormatString
                End With

                VisualStyleForm.ScaleControlToScaleFactor(control)
                control.Minimum = field.MinValue
                control.Maximum = field.MaxValue

                info.Control = control
                info.AddLabel = True
                info.BoundProperty = "DatabaseValue"
                ' The width adds a single control height to the text width: a longest formatted
                ' value of 12 characters at factor 1 and height 20 gives 12*10+20 = 140.
                info.ExplicitWidth = CalculatedWidth(field) + control.Height
            End If
        End Sub
    End Class
End Namespace
