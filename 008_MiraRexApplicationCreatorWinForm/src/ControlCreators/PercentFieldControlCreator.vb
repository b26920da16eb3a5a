' Creates a DataPercentTextBox for percent fields through the shared text setup, limited to the
' length of the longest formatted minimum or maximum value.
Imports System.Diagnostics.CodeAnalysis

Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.WinForms.DataControls
Imports MiraRex.WinForms.StandardForms

Namespace ControlCreators
    ''' <summary>
    ''' Creates data edit/input controls for <see cref="PercentField"/> fields.
    ''' </summary>
    Public Class PercentFieldControlCreator
        Inherits NumericFieldControlCreator

        ''' <summary>
        ''' Creates the control.
        ''' </summary>
        <SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
        Public Overrides Sub CreateControl(ByVal info As ControlCreatorInfo)
            If TypeOf info.Field Is PercentField Then
                ConfigureTextControl(New DataPercentTextBox, info, MaxLength(info.Field))
                ' Unlike the other numeric creators, no control height is added here: 4 characters
                ' at factor 1 give exactly 40.
                info.ExplicitWidth = CalculatedWidth(info.Field)
            End If
        End Sub
    End Class
End Namespace
