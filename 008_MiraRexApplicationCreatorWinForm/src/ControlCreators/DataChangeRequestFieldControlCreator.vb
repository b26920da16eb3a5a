' Builds the edit control for data change request fields by handing a new
' DataDataChangeRequestFieldTextBox to the text setup inherited from StringFieldControlCreator;
' fields of any other type leave info unchanged.
Imports System.Diagnostics.CodeAnalysis

Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.WinForms.DataControls

Namespace ControlCreators
    ''' <summary>
    ''' Creates data edit controls for <see cref="DataChangeRequestField"/> fields.
    ''' </summary>
    Public Class DataChangeRequestFieldControlCreator
        Inherits StringFieldControlCreator

        ''' <summary>
        ''' Creates the control.
        ''' </summary>
        <SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
        Public Overrides Sub CreateControl(ByVal info As ControlCreatorInfo)
            If TypeOf info.Field Is DataChangeRequestField Then
                ' Integer.MaxValue goes where the numeric creators pass MaxLength of the field, so
                ' no length is derived from the field here.
                ConfigureTextControl(New DataDataChangeRequestFieldTextBox, info, Integer.MaxValue)
            End If
        End Sub
    End Class
End Namespace
