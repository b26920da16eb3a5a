' Builds a DataFileNameBox for file name fields. An optional FileNameFieldModeHint sets the box's
' mode, file and path checks, initial directory, and browse and search options. Without a hint, or
' with a hint that has no title, SetDefaultTitle names the browse dialog from the field's friendly
' name. The box is scaled and returned through info bound to DBFileName; fields of other types
' leave info unchanged.
Imports System.Diagnostics.CodeAnalysis

Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.WinForms.DataControls
Imports MiraRex.ApplicationCreator.WinForms.Hints
Imports MiraRex.WinForms.Controls
Imports MiraRex.WinForms.StandardForms

Namespace ControlCreators
    ''' <summary>
    ''' Creates data edit controls for <see cref="FileNameField"/> fields.
    ''' </summary>
    Public Class FileNameFieldControlCreator
        Inherits ControlCreatorBase

        ''' <summary>
        ''' Only Open and Save get a default title; any other mode leaves the title as it is.
        ''' </summary>
        Private Sub SetDefaultTitle(ByVal info As ControlCreatorInfo, ByVal fileNameBox As FileNameBox)
            ' Example: a field named Invoice in Save mode gets the title Invoice speichern. The
            ' mode must already be set when this runs, so the hint's mode is applied before the
            ' call.
            Select Case fileNameBox.Mode
                Case FileNameBox.FileMode.Open
                    fileNameBox.BrowseDialogTitle = info.Field.FriendlyName & " öffnen"
                Case FileNameBox.FileMode.Save
                    fileNameBox.BrowseDialogTitle = info.Field.FriendlyName & " speichern"
            End Select
        End Sub

        ''' <summary>
        ''' Creates the control.
        ''' </summary>
        <SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
        Public Overrides Sub CreateControl(ByVal info As ControlCreatorInfo)
            Dim field As FileNameField

            field = TryCast(info.Field, FileNameField)
            If field IsNot Nothing Then
                Dim control As New DataFileNameBox
                Dim modeHint As FileNameFieldModeHint

                With control
                    .Name = field.Name
                    .Field = info.Field
                    modeHint = FileNameFieldModeHint.Find(info.Field.Hints)

                    ' Without a hint, the box keeps its own default mode and the title follows
                    ' that mode.
                    If modeHint Is Nothing Then
                        SetDefaultTitle(info, control)
                    Else
                        .Mode = modeHint.Mode

                        .CheckFileExists = modeHint.CheckFileExists
                        .CheckPathExists = modeHint.CheckPathExists
                        .OverwritePrompt = modeHint.OverwritePrompt
                        .InitialDirectory = modeHint.InitialDirectory
                        .SearchEnabled = modeHint.SearchEnabled
                        .BrowseEnabled = modeHint.BrowseEnabled

                        ' An empty hint title falls back to the default built from the mode
                        ' assigned just above.
                        If modeHint.BrowseDialogTitle.Length = 0 Then
                            SetDefaultTitle(info, control)
                        Else
                            .BrowseDialogTitle = modeHint.BrowseDialogTitle
                        End If
                    End If

                    .NoEdit = Not info.Editable

                    ' Outside search dialogs, the clear button is shown and enabled only for
                    ' nullable fields; in search dialogs both keep the box's defaults.
                    If info.Usage <> ControlUsage.SearchDialog Then
                        .ClearVisible = info.Field.IsNullable
                        .ClearEnabled = .ClearVisible
                    End If

                    .Filter = field.FileNameSpecifications.DialogBoxFilter
                End With

                VisualStyleForm.ScaleControlToScaleFactor(control)
                info.Control = control
                info.AddLabel = True
                info.BoundProperty = "DBFileName"
                info.WidthStyle = ControlCreatorInfo.SizeStyle.Maximum
            End If
        End Sub
    End Class
End Namespace
