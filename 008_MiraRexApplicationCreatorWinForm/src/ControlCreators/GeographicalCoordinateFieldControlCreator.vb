' Builds a coordinate text box for geographical coordinate fields, reusing the width calculation
' of NumericFieldControlCreator. Server-determined fields and fields of other types leave info
' unchanged, so no control is created for them here.
Imports System.Diagnostics.CodeAnalysis

Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.WinForms.DataControls
Imports MiraRex.WinForms.StandardForms

Namespace ControlCreators
    ''' <summary>
    ''' Creates data edit controls for <see cref="GeographicalCoordinateFieldBase"/>
    ''' fields.
    ''' </summary>
    Public Class GeographicalCoordinateFieldControlCreator
        Inherits NumericFieldControlCreator

        ''' <summary>
        ''' Creates the control.
        ''' </summary>
        <SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
        Public Overrides Sub CreateControl(ByVal info As ControlCreatorInfo)
            Dim field As GeographicalCoordinateFieldBase

            field = TryCast(info.Field, GeographicalCoordinateFieldBase)
            If (field IsNot Nothing) AndAlso (Not info.Field.IsServerDetermined) Then
                Dim control As New DataGeographicalCoordinateTextBox

                With control
                    .Name = field.Name
                    .NoEdit = Not info.Editable
                    .Field = info.Field
                End With

                VisualStyleForm.ScaleControlToScaleFactor(control)
                info.Control = control
                info.AddLabel = True
                info.BoundProperty = "DatabaseValue"
                ' The width is the scaled text width plus one control height: a longest formatted
                ' value of 8 characters at scaling factor 1 and height 20 gives 8*10*1+20 = 100.
                info.ExplicitWidth = CalculatedWidth(field) + control.Height
            End If
        End Sub
    End Class
End Namespace
