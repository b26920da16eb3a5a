' Creates a display-only control for a ProcedureInvocationInfoField, bound to DatabaseValue and
' stretched to maximum width. Any other field type leaves info untouched.
Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.FieldTypes

Imports MiraRex.WinForms.StandardForms

Namespace ControlCreators

    Public Class ProcedureInvocationInfoControlCreator
        Inherits WinForms.ControlCreatorBase

        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> Public Overrides Sub CreateControl(ByVal info As WinForms.ControlCreatorInfo)
            If TypeOf info.Field Is ProcedureInvocationInfoField Then
                Dim MyProcedureInvocationInfoControl As ProcedureInvocationInfoControl = New ProcedureInvocationInfoControl
                With MyProcedureInvocationInfoControl
                    ' Scaling runs before the name and field are set. No explicit height is
                    ' reported back through info.
                    VisualStyleForm.ScaleControlToScaleFactor(MyProcedureInvocationInfoControl)
                    .Name = info.Field.Name
                    .Field = info.Field
                    ' Editing is off whatever info.Editable or the usage says, and search dialogs
                    ' are not excluded by this creator.
                    .NoEdit = True
                End With
                info.Control = MyProcedureInvocationInfoControl
                info.AddLabel = True
                info.BoundProperty = "DatabaseValue"
                info.WidthStyle = WinForms.ControlCreatorInfo.SizeStyle.Maximum
            End If
        End Sub
    End Class

End Namespace
