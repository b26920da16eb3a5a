Imports MiraRex.ApplicationCreator.FieldTypes

Namespace ControlCreators
    ''' <summary>
    ''' Creates data display controls for <see cref="GuidField"/> fields.
    ''' </summary>
    Public Class GuidFieldControlCreator
        Inherits StringFieldControlCreator

        ''' <summary>
        ''' Creates the control.
        ''' </summary>
        Public Overrides Sub CreateControl(ByVal info As ControlCreatorInfo)
            If TypeOf info.Field Is GuidField Then
                ' This field is display-only: info.Editable is forced to False after the text
                ' control is created.
                CreateTextControl(info, 1)
                info.WidthStyle = ControlCreatorInfo.SizeStyle.Maximum
                info.Editable = False
            End If
        End Sub
    End Class
End Namespace
