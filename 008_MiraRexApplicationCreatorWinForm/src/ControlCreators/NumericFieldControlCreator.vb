Imports System.Diagnostics.CodeAnalysis

Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.WinForms.DataControls
Imports MiraRex.WinForms.StandardForms

Namespace ControlCreators
    ''' <summary>
    ''' Contains common functionality for data entry controls for numeric fields.
    ''' </summary>
    Public Class NumericFieldControlCreator
        Inherits StringFieldControlCreator

        ''' <summary>
        ''' Determines the maximum length of the formatted values of
        ''' <paramref name="field"/>.
        ''' </summary>
        ''' <param name="field"></param>
        ''' <returns></returns>
        ''' <remarks>
        ''' If neither a minimum nor a maximum value yields a length, 10 is returned.
        ''' </remarks>
        Protected Shared Function MaxLength(ByVal field As NumericField) As Integer
            ' Worked example: a formatted minimum of 4 characters and a formatted maximum of 6
            ' give 6. With no limits set, both lengths stay 0 and the result is 10.
            With field
                Dim val1, val2 As Integer

                If .HasMinValue Then
                    val1 = .FormatValue(.UntypedMinValue).Length
                End If

                If .HasMaxValue Then
                    val2 = .FormatValue(.UntypedMaxValue).Length
                End If

                If val2 > val1 Then
                    val1 = val2
                End If

                If val1 = 0 Then
                    val1 = 10
                End If

                Return val1
            End With
        End Function

        ''' <summary>
        ''' Determines the optimal width for a control for <paramref name="field"/>.
        ''' </summary>
        Protected Shared Function CalculatedWidth(ByVal field As NumericField) As Integer
            ' Ten units per character, scaled: 6 characters at factor 1 give 60, and at factor 1.5
            ' give 90.
            Return MaxLength(field) * 10 * VisualStyleForm.FormScalingFactor
        End Function

        ''' <summary>
        ''' Creates the control.
        ''' </summary>
        <SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
        Public Overrides Sub CreateControl(ByVal info As ControlCreatorInfo)
            ' The TypeOf check ensures the passed field is a NumericField before MaxLength and
            ' CalculatedWidth use it.
            If TypeOf info.Field Is NumericField Then
                ConfigureTextControl(New DataNumericTextBox, info, MaxLength(info.Field))
                ' This reads info.Control, so it must follow ConfigureTextControl. One control
                ' height is added to the character width.
                info.ExplicitWidth = CalculatedWidth(info.Field) + info.Control.Height
            End If
        End Sub
    End Class
End Namespace
