' Builds a restricted text box for digit string fields, combining the field's length, alignment
' and wildcard flags with an optional StringFieldLayoutHint that controls casing, multiline
' display and password masking. Search dialogs get single-line boxes that always accept both
' wildcards. The finished control is scaled and returned through info with a label, the
' DatabaseValue binding and maximum width. Fields of other types leave info unchanged.
Imports System.Diagnostics.CodeAnalysis

Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.WinForms.DataControls
Imports MiraRex.ApplicationCreator.WinForms.Hints
Imports MiraRex.WinForms.StandardForms

Namespace ControlCreators
    ''' <summary>
    ''' Creates data edit controls for <see cref="DigitStringField"/> fields.
    ''' </summary>
    Public Class DigitStringFieldControlCreator
        Inherits ControlCreatorBase

        ''' <summary>
        ''' Mask character shown when a layout hint asks for password style.
        ''' </summary>
        Public Const DefaultPasswordChar As Char = "*"c

        ''' <summary>
        ''' Creates the control.
        ''' </summary>
        <SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
        Public Overrides Sub CreateControl(ByVal info As ControlCreatorInfo)
            Dim field As DigitStringField

            field = TryCast(info.Field, DigitStringField)
            If field IsNot Nothing Then
                Dim control As New DataRestrictedTextBox
                Dim layoutHint As StringFieldLayoutHint

                With control
                    .Name = field.Name
                    .MaxLength = field.MaxLength
                    .NoEdit = Not info.Editable
                    layoutHint = StringFieldLayoutHint.Find(info.Field.Hints)
                    .Field = info.Field

                    ' The field's alignment sets the initial TextAlign; when a layout hint is
                    ' present, its TextAlign replaces this value further down.
                    Select Case .Field.Alignment
                        Case FieldAlignment.Left
                            .TextAlign = HorizontalAlignment.Left
                        Case FieldAlignment.Center
                            .TextAlign = HorizontalAlignment.Center
                        Case FieldAlignment.Right
                            .TextAlign = HorizontalAlignment.Right
                    End Select

                    If layoutHint IsNot Nothing Then
                        .CharacterCasing = layoutHint.CharacterCasing

                        ' Multiline applies only outside search dialogs: a height of 20 with
                        ' DisplayLines 3 becomes 60. Wrapped text needs only a vertical scroll
                        ' bar, while unwrapped text gets both.
                        If (layoutHint.DisplayLines > 1) And (info.Usage <> ControlUsage.SearchDialog) Then
                            .Height *= layoutHint.DisplayLines
                            .Multiline = True

                            If layoutHint.WordWrap Then
                                .ScrollBars = ScrollBars.Vertical
                            Else
                                .ScrollBars = ScrollBars.Both
                            End If
                        End If

                        If layoutHint.PasswordStyle Then
                            .PasswordChar = DefaultPasswordChar
                        End If

                        .TextAlign = layoutHint.TextAlign
                        .WordWrap = (layoutHint.WordWrap) And (info.Usage <> ControlUsage.SearchDialog)
                    End If

                    ' The character set is built up in order: digits first, then ? and * as
                    ' allowed, so a search dialog always ends with 0123456789?*.
                    .ValidCharacters = "0123456789"

                    If (field.AllowSingleCharWildcard) Or (info.Usage = ControlUsage.SearchDialog) Then
                        .ValidCharacters &= "?"
                    End If

                    If (field.AllowMultipleCharWildcard) Or (info.Usage = ControlUsage.SearchDialog) Then
                        .ValidCharacters &= "*"
                    End If

                    ' ? becomes the fill character only when the field asks for it; otherwise the
                    ' box keeps its default.
                    If field.FillWithSingleCharWildcard Then
                        .FillCharacter = "?"c
                    End If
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
