Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.WinForms.StandardForms

Namespace ControlCreators

    ''' <summary>
    ''' Chooses one of three controls for a ReferenceField from properties of its master table: a
    ''' text box, a hierarchy tree control, or a combo box. For any other field type the method
    ''' returns with info unchanged.
    ''' </summary>
    Public Class ReferenceFieldControlCreator
        Inherits WinForms.ControlCreatorBase

        ''' <summary>
        ''' Each branch stores its new control in info.Control, which takes ownership, so nothing is
        ''' disposed here; that is why CA2000 is suppressed.
        ''' </summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> Public Overrides Sub CreateControl(ByVal info As WinForms.ControlCreatorInfo)
            Dim MyField As ReferenceField

            MyField = TryCast(info.Field, ReferenceField)
            If MyField Is Nothing Then Exit Sub

            ' AddLabel is set before the branches. In any of the three branches, a detail
            ' reference field sets it back to False.
            info.AddLabel = True

            ' ManyRowsExpected is checked before IsHierarchy, so a hierarchy table that also
            ' expects many rows gets the text box, not the tree control.
            If MyField.MasterTable.ManyRowsExpected Then
                Dim ReferenceTextBox As ReferenceTextBox
                Dim BigTableDisplayLinesHint As Hints.BigTableReferenceDisplayLinesHint

                ' The text box is built from the default completer and the field itself.
                ReferenceTextBox = New ReferenceTextBox(ApplicationCompleter.DefaultApplicationCompleter, MyField)

                With ReferenceTextBox
                    .Name = info.Field.Name
                    .NoEdit = Not info.Editable
                    ' Only the text box gets a database factory from DefaultObjects. The tree
                    ' control and the combo box are not given one.
                    .DBFactory = DefaultObjects.DBFactory()

                    ' A detail reference field is shown but never editable: all buttons are hidden
                    ' and disabled, the control is disabled, and no label is added.
                    If info.IsDetailReferenceField Then
                        .BrowseVisible = False
                        .BrowseEnabled = False
                        .SearchVisible = False
                        .SearchEnabled = False
                        .ClearVisible = False
                        .ClearEnabled = False
                        info.AddLabel = False
                        .Enabled = False
                    ElseIf info.Usage Then
                        .BrowseVisible = False
                        .BrowseEnabled = False
                        .AddNewRowOnSearchAllowed = False
                        ' In a search dialog the clear button is shown even for a non-nullable
                        ' field. Elsewhere it follows IsNullable.
                        .ClearVisible = MyField.IsNullable Or info.Usage = ControlUsage.SearchDialog
                        ' Depends on ClearVisible being assigned on the line above.
                        .ClearEnabled = .ClearVisible And info.Editable
                    Else
                        ' With the zero usage value, the clear button follows IsNullable alone. It
                        ' is enabled only when the field is also editable, so a nullable read-only
                        ' field shows a disabled clear button.
                        .ClearVisible = MyField.IsNullable
                        .ClearEnabled = MyField.IsNullable And info.Editable
                    End If

                    ' The hint scales the height by a whole number of lines. For example, 22 px
                    ' with DisplayLines = 3 gives 66 px.
                    BigTableDisplayLinesHint = Hints.BigTableReferenceDisplayLinesHint.Find(MyField.MasterTable.Hints)
                    ' Find returns Nothing when the master table has no such hint, and the control
                    ' then keeps its default height.
                    If BigTableDisplayLinesHint IsNot Nothing Then
                        .Height *= BigTableDisplayLinesHint.DisplayLines
                    End If

                    ' Scaling runs after the height is multiplied, so the scale factor applies to
                    ' the full multi-line height.
                    VisualStyleForm.ScaleControlToScaleFactor(ReferenceTextBox)
                End With

                info.Control = ReferenceTextBox
                ' Each branch binds the same DatabaseValue property, so a caller sees one property
                ' name whichever control is chosen.
                info.BoundProperty = "DatabaseValue"

            ElseIf MyField.MasterTable.IsHierarchy Then
                Dim RecursiveReferenceTableControl As RecursiveReferenceTableControl

                ' The tree control is built from the master table's hierarchy reference, found by
                ' FindHierarchyReference. It does not receive the field or the completer.
                RecursiveReferenceTableControl = New RecursiveReferenceTableControl(MyField.MasterTable.FindHierarchyReference())
                With RecursiveReferenceTableControl
                    .Name = info.Field.Name
                    .NoEdit = Not info.Editable
                    ' Search is turned off in every case for the tree control. Only browse, clear,
                    ' AddLabel and Enabled vary by branch.
                    .SearchEnabled = False
                    .SearchVisible = False
                    ' The detail, usage and default branches apply the same rules as the text box,
                    ' except for the search buttons, which are already off.
                    If info.IsDetailReferenceField Then
                        .BrowseEnabled = False
                        .BrowseVisible = False
                        .ClearEnabled = False
                        .ClearVisible = False
                        info.AddLabel = False
                        .Enabled = False
                    ElseIf info.Usage Then
                        .BrowseVisible = False
                        .BrowseEnabled = False
                        .AddNewRowOnSearchAllowed = False
                        .ClearVisible = MyField.IsNullable Or info.Usage = ControlUsage.SearchDialog
                        .ClearEnabled = .ClearVisible And info.Editable
                    Else
                        .ClearVisible = MyField.IsNullable
                        .ClearEnabled = MyField.IsNullable And info.Editable
                    End If

                    ' The tree control has no display-lines hint, so scaling applies to its
                    ' default height.
                    VisualStyleForm.ScaleControlToScaleFactor(RecursiveReferenceTableControl)
                End With

                info.Control = RecursiveReferenceTableControl
                info.BoundProperty = "DatabaseValue"

            Else
                ' This is the fallback for master tables that neither expect many rows nor form a
                ' hierarchy. It is built from the default completer and the field, like the text
                ' box.
                Dim OriginalComboBox As ReferenceComboBox

                OriginalComboBox = New ReferenceComboBox(ApplicationCompleter.DefaultApplicationCompleter, MyField)
                With OriginalComboBox
                    .Name = info.Field.Name
                    .NoEdit = Not info.Editable
                    ' The combo box follows the same three-way rules as the text box, search
                    ' buttons included. It gets neither a database factory nor a height
                    ' adjustment.
                    If info.IsDetailReferenceField Then
                        .BrowseEnabled = False
                        .BrowseVisible = False
                        .SearchEnabled = False
                        .SearchVisible = False
                        .ClearEnabled = False
                        .ClearVisible = False
                        info.AddLabel = False
                        .Enabled = False
                    ElseIf info.Usage Then
                        .BrowseVisible = False
                        .BrowseEnabled = False
                        .AddNewRowOnSearchAllowed = False
                        .ClearVisible = MyField.IsNullable Or info.Usage = ControlUsage.SearchDialog
                        .ClearEnabled = .ClearVisible And info.Editable
                    Else
                        .ClearVisible = MyField.IsNullable
                        .ClearEnabled = MyField.IsNullable And info.Editable
                    End If

                    VisualStyleForm.ScaleControlToScaleFactor(OriginalComboBox)
                End With

                info.Control = OriginalComboBox
                ' The width style is set after the If block, so it applies to whichever of the
                ' three controls was created.
                info.BoundProperty = "DatabaseValue"
            End If

            ' All three reference controls get the maximum width.
            info.WidthStyle = WinForms.ControlCreatorInfo.SizeStyle.Maximum
        End Sub
    End Class

End Namespace
