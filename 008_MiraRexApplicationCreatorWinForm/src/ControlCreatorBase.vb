' Base for objects that build a data control for a field, plus a helper that measures how wide a
' label needs to be for a text.
Imports MiraRex.WinForms.StandardForms

Public MustInherit Class ControlCreatorBase

    Public Shared Function TextControlWidth(ByVal text As String) As Integer
        Using u As New Label
            ' Five dots pad the text, and the width is measured after scaling, so the result
            ' already includes the current scale factor.
            u.Text = text & "....."
            VisualStyleForm.ScaleControlToScaleFactor(u)
            u.AutoSize = True
            Return u.PreferredWidth
        End Using
    End Function

    Public MustOverride Sub CreateControl(ByVal info As ControlCreatorInfo)

    Protected Sub New()
        MyBase.New()
    End Sub
End Class
