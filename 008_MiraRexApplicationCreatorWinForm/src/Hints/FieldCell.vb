' Cell of a layout table that holds one field. While the table editor is being filled, it creates
' the field's control and records in the shared arguments the needed width, the maximum-height
' control, keyboard shortcuts and the field-to-control mapping.
Imports Microsoft.VisualBasic.CallType
Imports MiraRex.WinForms.StandardForms
Imports MiraRex.Utilities.Collections
Namespace Hints
    Public Class FieldCell
        Inherits FieldCellBase

        Public Sub New(ByVal parent As LayoutTable, ByVal coordinate As LayoutCellCoordinate, ByVal [field] As Field)
            MyBase.New(parent, coordinate, [field])
        End Sub

#Region "Properties"
        Public Property ErrorNotificationCellCoordinate As LayoutCellCoordinate?
#End Region
#Region "Methods"
        Friend Overrides Sub FillTableEditor(ByVal args As FillTableEditorArgs)
            ' Stops early for fields that get no control, and then again if no control could be
            ' obtained.
            If not MyBase.IsControlToCreate(args.DetailReferenceField) Then Exit Sub
            If Not args.GetOrCreateControl(MyBase.Content) Then Exit Sub

            ' For example, with the Explicit width style and an explicit width of 200, the needed
            ' width is 200 whatever the control's own width is.
            args.NeededWidth = MyBase.GetNeededControlDimension(args.ControlCreatorInfo.WidthStyle, args.ControlCreatorInfo.Control.Width, args.ControlCreatorInfo.ExplicitWidth)
            If args.ControlCreatorInfo.HeightStyle = ControlCreatorInfo.SizeStyle.Maximum Then args.MaximumHeightControl = args.ControlCreatorInfo.Control
            If args.ControlCreatorInfo.AddShortcut Then args.ShortcutGenerator.Add(args.ControlCreatorInfo.Control)
            ' Only direct children of the created control get shortcuts, and only when the control
            ' is editable and sub-control shortcuts are requested.
            If args.ControlCreatorInfo.Editable AndAlso args.ControlCreatorInfo.AddSubControlShortcuts Then
                For Each control As System.Windows.Forms.Control In args.ControlCreatorInfo.Control.Controls
                    args.ShortcutGenerator.Add(control)
                Next
            End If
            If MyBase.Content.Parent IsNot Nothing Then args.EditableControlsByField.Add(MyBase.Content, args.Control)
        End Sub
#End Region
    End Class
End Namespace
