' Builds a DataEncryptedTextBox for encrypted string fields. It copies the field's name, decrypted
' length limit, Windows password check and similarity checker onto the box, then scales it and
' returns it through info with a label, the DatabaseValue binding and maximum width. Fields of
' other types leave info unchanged.
Imports System.Diagnostics.CodeAnalysis
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.WinForms.DataControls
Imports MiraRex.WinForms.StandardForms

Namespace ControlCreators
    ''' <summary>
    ''' Creates data edit controls for <see cref="EncryptedStringField"/> fields.
    ''' </summary>
    Public Class EncryptedStringFieldControlCreator
        Inherits ControlCreatorBase

        ''' <summary>
        ''' Creates the control.
        ''' </summary>
        <SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
        Public Overrides Sub CreateControl(ByVal info As ControlCreatorInfo)
            Dim field As EncryptedStringField

            field = TryCast(info.Field, EncryptedStringField)
            If field IsNot Nothing Then
                Dim control As New DataEncryptedTextBox

                With control
                    .Name = field.Name
                    ' The limit is MaxDecryptedLength, so it restricts what the user types rather
                    ' than the length of the stored encrypted value.
                    .MaxLength = field.MaxDecryptedLength
                    .NoEdit = Not info.Editable
                    .Field = field
                    .CheckWindowsPassword = field.CheckWindowsPassword
                    .SimilarityChecker = field.SimilarityChecker
                End With

                VisualStyleForm.ScaleControlToScaleFactor(control)
                info.Control = control
                info.AddLabel = True
                info.BoundProperty = "DatabaseValue"
                info.WidthStyle = ControlCreatorInfo.SizeStyle.Maximum
            End If
        End Sub
    End Class
End Namespace
