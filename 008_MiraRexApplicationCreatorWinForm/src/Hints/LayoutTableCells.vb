' Supplies the cell kinds that produce controls for a layout grid, plus the argument object that
' carries inputs and outputs between LayoutTable.FillTableEditor and each cell. Each cell's
' FillTableEditor writes its result into args.Control, optionally along with LabelWidth and
' NeededWidth. FieldLabelCell also reads and then clears ControlCreatorInfo. GetOrCreateControl
' caches one ControlCreatorInfo per field, so every request for the same field returns the same
' control.
Imports System.Windows.Forms, System.Drawing
Imports MiraRex.ApplicationCreator.WinForms.Hints
Imports MiraRex.Utilities
Imports MiraRex.Utilities.Collections
Imports MiraRex.WinForms.StandardForms, MiraRex.WinForms.Controls
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace Hints

#Region "Cell types"

    ''' <summary>
    ''' Label for a field, optionally underlined, optionally tied to the control in a target cell.
    ''' </summary>
    Public Class FieldLabelCell
        Inherits FieldCellBase

        Public Sub New(parent As LayoutTable, coordinate As LayoutCellCoordinate, field As Field)
            MyBase.New(parent, coordinate, field)
            Me.myCustomText = String.Empty
        End Sub

        Public Property Underlined() As Boolean


        Public Property TargetCoordinate As LayoutCellCoordinate?




        ''' <summary>
        ''' Creates a label only when the field's control can be obtained and its ControlCreatorInfo
        ''' asks for one. The text is CustomText if set, otherwise the field's FriendlyName, with
        ''' &amp; doubled so it shows literally instead of marking a mnemonic. A colon is added
        ''' unless underlined, so Price &amp; Tax becomes Price &amp;&amp; Tax:.
        ''' </summary>
        Friend Overrides Sub FillTableEditor(args As FillTableEditorArgs)
            If IsControlToCreate(args.DetailReferenceField) Then
                If args.GetOrCreateControl(Content) Then
                    If args.ControlCreatorInfo.AddLabel Then
                        Dim text As String
                        If Me.CustomText.Length = 0 Then
                            text = Content.FriendlyName
                        Else
                            text = Me.CustomText
                        End If
                        text = text.Replace("&", "&&")
                        If Not Underlined Then text += ":"

                        Dim result = CreateLabel(Of FullSelectLabel)(text)

                        ' Underlined labels are vertically centered, nudged down 2 pixels and
                        ' report a width from TextControlWidth. Plain labels sit at the bottom and
                        ' autosize, leaving LabelWidth, and so NeededWidth, at 0 in the fresh
                        ' per-cell args.
                        If Underlined Then
                            result.TextAlign = ContentAlignment.MiddleLeft

                            result.Margin = New Padding(result.Margin.Left, result.Margin.Top + 2, result.Margin.Right, result.Margin.Bottom)
                            args.LabelWidth = ControlCreatorBase.TextControlWidth(text)
                        Else
                            result.TextAlign = ContentAlignment.BottomLeft
                            result.AutoSize = True
                        End If
                        args.NeededWidth = args.LabelWidth

                        result.FilledWithPoints = Underlined

                        result.Name = Content.FriendlyName + "Label"

                        args.Control = result
                        ' Registered with the shortcut generator shared by all cells.
                        args.ShortcutGenerator.Add(result)
                    End If
                End If
            End If

            ' Cleared in every case, so LayoutTable.FillTableEditor does not apply the field's
            ' binding, size styles or control-column marking to the label.
            args.ControlCreatorInfo = Nothing

        End Sub

        ''' <summary>
        ''' Nothing is stored as an empty string, which means FriendlyName is used.
        ''' </summary>
        Public Property CustomText As String
            Get
                Return Me.myCustomText
            End Get
            Set(value As String)
                If value Is Nothing Then
                    Me.myCustomText = String.Empty
                Else
                    Me.myCustomText = value
                End If
            End Set
        End Property
        Private myCustomText As String
    End Class

    ''' <summary>
    ''' Heading text; LayoutTable.FillTableEditor later spans it across all columns.
    ''' </summary>
    Public Class GroupLabelCell
        Inherits LayoutTableCellBase(Of String)
        Public Sub New(parent As LayoutTable, coordinate As LayoutCellCoordinate, text As String)
            MyBase.New(parent, coordinate, text)
        End Sub

        <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
        Friend Overrides Sub FillTableEditor(args As FillTableEditorArgs)
            Dim label As New Label()
            VisualStyleForm.ScaleControlToScaleFactor(label)
            label.Text = Content

            ' An empty heading keeps the label's default background. A non-empty one gets a system
            ' colour that depends on whether visual styles are on.
            If Content.Length > 0 Then
                If EnvironmentChecker.UseVisualStyles Then label.BackColor = SystemColors.ActiveBorder Else label.BackColor = SystemColors.ControlDark
            End If

            label.TextAlign = ContentAlignment.MiddleCenter

            ' Two extra pixels above and one below.
            label.Margin = New Padding(label.Margin.Left, label.Margin.Top + 2, label.Margin.Right, label.Margin.Bottom + 1)

            args.Control = label
        End Sub
    End Class

    ''' <summary>
    ''' Plain text: ampersands are doubled so they show literally, while the width is taken from the
    ''' original text.
    ''' </summary>
    Public Class TextCell
        Inherits LayoutTableCellBase(Of String)
        Public Sub New(parent As LayoutTable, coordinate As LayoutCellCoordinate, text As String)
            MyBase.New(parent, coordinate, text)
        End Sub

        Friend Overrides Sub FillTableEditor(args As FillTableEditorArgs)
            args.Control = CreateLabel(Of Label)(Content.Replace("&", "&&"))
            args.LabelWidth = ControlCreatorBase.TextControlWidth(Content)
            args.NeededWidth = args.LabelWidth
        End Sub
    End Class

    Public Class NestedTableCell
        Inherits LayoutTableCellBase(Of LayoutTable)
        Public Sub New(parent As LayoutTable, coordinate As LayoutCellCoordinate, nestedTable As LayoutTable)
            MyBase.New(parent, coordinate, nestedTable)
        End Sub

        ''' <summary>
        ''' The nested table writes its own TableLayoutPanel into args.Control, which the cast
        ''' relies on. That panel is switched to grow-only and also anchored right so it can widen
        ''' with the outer column.
        ''' </summary>
        Friend Overrides Sub FillTableEditor(args As FillTableEditorArgs)
            Content.FillTableEditor(args)
            With DirectCast(args.Control, TableLayoutPanel)
                .AutoSizeMode = AutoSizeMode.GrowOnly
                .Anchor = .Anchor Or AnchorStyles.Right
            End With
        End Sub
    End Class

#End Region

End Namespace

Namespace Hints
    ''' <summary>
    ''' Per-cell carrier. The read-only members are inputs shared by reference across all cells of
    ''' an editor, while Control, ControlCreatorInfo, LabelWidth, NeededWidth and
    ''' MaximumHeightControl are outputs a cell fills in. Every constructor argument except
    ''' detailReferenceField must be non-null.
    ''' </summary>
    Friend Class FillTableEditorArgs
        Public Sub New(dataTable As DataTable, dataForm As DataFormBase, detailReferenceField As FieldTypes.ReferenceField, isEditable As Boolean, runtimeCalculatedValues As FieldValuePairCollection, maximumWidthControls As IList(Of Control),
                       editableControlsByField As Dictionary(Of Field, Control), errorProvidingControlsByEditableControl As Dictionary(Of Control, Control), shortcutGenerator As ShortcutGenerator,
                       controlCache As Dictionary(Of Field, ControlCreatorInfo))
            If dataTable Is Nothing Then Throw New ArgumentNullException("dataTable")
            If dataForm Is Nothing Then Throw New ArgumentNullException("dataForm")
            If runtimeCalculatedValues Is Nothing Then Throw New ArgumentNullException("runtimeCalculatedValues")
            If maximumWidthControls Is Nothing Then Throw New ArgumentNullException("maximumWidthControls")
            If editableControlsByField Is Nothing Then Throw New ArgumentNullException("editableControlsByField")
            If errorProvidingControlsByEditableControl Is Nothing Then Throw New ArgumentNullException("errorProvidingControlsByEditableControl")
            If shortcutGenerator Is Nothing Then Throw New ArgumentNullException("shortcutGenerator")
            If controlCache Is Nothing Then Throw New ArgumentNullException("controlCache")

            ' The read-only auto-properties are set through their generated underscore fields.
            Me._DataTable = dataTable
            Me._DataForm = dataForm
            Me._DetailReferenceField = detailReferenceField
            Me._IsEditable = isEditable

            Me._RuntimeCalculatedFields = runtimeCalculatedValues
            Me._EditableControlsByField = editableControlsByField
            Me._ErrorProvidingControlsByEditableControl = errorProvidingControlsByEditableControl

            Me._MaximumWidthControls = maximumWidthControls

            Me._ShortcutGenerator = shortcutGenerator

            Me._ControlCreatorInfoCache = controlCache
        End Sub

        Public ReadOnly Property EditableControlsByField As Dictionary(Of Field, Control)

        Public ReadOnly Property ErrorProvidingControlsByEditableControl As Dictionary(Of Control, Control)

        Public ReadOnly Property ShortcutGenerator As ShortcutGenerator

        Public ReadOnly Property DataTable As DataTable

        Public ReadOnly Property DataForm As DataFormBase

        Public ReadOnly Property MaximumWidthControls As IList(Of Control)

        ''' <summary>
        ''' If the editor for this table is created within another editor, this property specifies the control that is used to edit a row of the table.
        ''' </summary>
        Public Property MaximumHeightControl As Control

        Public ReadOnly Property RuntimeCalculatedFields As FieldValuePairCollection

        Public ReadOnly Property DetailReferenceField As FieldTypes.ReferenceField

        Public ReadOnly Property IsEditable() As Boolean


        Public Property ControlCreatorInfo As ControlCreatorInfo

        Public Property Control As Control

        Private myNeededWidth As Integer
        ''' <summary>
        ''' Negative values throw PropertyOutOfRangeException; LabelWidth below follows the same
        ''' rule.
        ''' </summary>
        Public Property NeededWidth As Integer
            Get
                Return Me.myNeededWidth
            End Get
            Set(value As Integer)
                If value < 0 Then Throw New PropertyOutOfRangeException("NeededWidth")
                Me.myNeededWidth = value
            End Set
        End Property

        Private myLabelWidth As Integer
        ''' <summary>
        ''' If <see cref="NeededWidth"/> is bigger than myLabelWidth, then not the whole control fits into the available width, only the control without label.
        ''' </summary>
        Public Property LabelWidth As Integer
            Get
                Return Me.myLabelWidth
            End Get
            Set(value As Integer)
                If value < 0 Then Throw New PropertyOutOfRangeException("LabelWidth")
                Me.myLabelWidth = value
            End Set
        End Property

        Public ReadOnly Property ControlCreatorInfoCache As Dictionary(Of Field, ControlCreatorInfo)

        ''' <summary>
        ''' Returns True, with Control and ControlCreatorInfo set, when the field has a control. A
        ''' cached field returns the stored info and its existing control, so every caller gets the
        ''' same instance. Otherwise a new info is built that is editable only when this editor is
        ''' editable, the field's UserInterface is Editable and the field has a Parent. The info is
        ''' cached only if a default creator produced a control, so a False result leaves nothing
        ''' cached and a later call tries again.
        ''' </summary>
        Public Function GetOrCreateControl(field As Field) As Boolean
            If Me.ControlCreatorInfoCache.ContainsKey(field) Then
                Me.ControlCreatorInfo = Me.ControlCreatorInfoCache(field)
                Me.Control = Me.ControlCreatorInfo.Control

                Return True
            Else
                Me.ControlCreatorInfo = New ControlCreatorInfo(field,
                                                               Me.IsEditable AndAlso field.UserInterface = Field.UserInterfaceOption.Editable AndAlso field.Parent IsNot Nothing, False, False)
                Me.Control = ApplicationCompleter.CreateControlUsingDefaultCreators(Me.ControlCreatorInfo)

                If Me.Control Is Nothing Then
                    Return False
                Else
                    Me.ControlCreatorInfoCache.Add(field, Me.ControlCreatorInfo)

                    Return True
                End If
            End If
        End Function
    End Class
End Namespace
