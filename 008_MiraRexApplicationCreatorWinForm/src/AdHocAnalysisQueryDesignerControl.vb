' Lets the user build an ad-hoc analysis query visually: pick a root table, expand its references
' in a tree, choose fields of the selected table node, set how each field is shown, grouped and
' sorted, and attach filter conditions with their input values. Control flows in cascades: the
' root table combo fills the tree, a tree selection fills the field list, a field selection fills
' the field panel and the condition list, and a condition selection fills the input fields. Each
' Fill method first calls its Reset counterpart, which clears and disables everything below that
' level. Edits are written straight into the QueryDefinition held in myQueryDefinition and its
' table nodes, field infos and conditions, after which CheckInUseObjects restyles the tree and the
' field list to mark what the query uses. The GetCurrent functions read the current selection back
' from the controls, so the controls themselves hold the navigation state.
Option Strict On
Option Explicit On
Imports MiraRex.ApplicationCreator.AdHocAnalysis
Imports MiraRex.ApplicationCreator.WinForms.Hints
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.Utilities
Imports MiraRex.WinForms.Controls
Imports MiraRex.WinForms.StandardForms

Public Class AdHocAnalysisQueryDesignerControl

#Region "Konstanten"
    ''' <summary>
    ''' Menu captions for the condition kinds offered by CAddCondition; the aggregate variants reuse
    ''' them behind the group calculation's friendly prefix and "- ".
    ''' </summary>
    Private Const EqualsNullConditionText As String = "Test auf Existenz"
    Private Const EqualsConditionText As String = "Test auf Gleichheit"
    Private Const StringLikeConditionText As String = "Mustervergleich"
    Private Const RangeConditionText As String = "Test auf von/bis-Bereich"
    Private Const FindViewSupplementConditionText As String = "Zusatzfilter"

    Private Const SuppressDuplicatesButtonMenuIndex As Integer = 0
    Private Const IncludeStatisticsButtonMenuIndex As Integer = 1
    Private Const IgnoreArbitraryRestrictionsButtonMenuIndex As Integer = 2
#End Region

#Region "Innere Klasse"
    ''' <summary>
    ''' Tree node that wraps one table node of the query model (the root or a reference) and keeps
    ''' its caption, icon and font in step with that model node.
    ''' </summary>
    Private Class TableNodeTreeNode
        Inherits TreeNode

#Region "Grundfunktionalität"
        ''' <summary>
        ''' The property setter below does the null check as well, but checking here reports the
        ''' constructor's parameter name.
        ''' </summary>
        Public Sub New(ByVal tableNode As TableNodeBase)
            If tableNode Is Nothing Then
                Throw New ArgumentNullException("tableNode")
            End If

            Me.TableNode = tableNode
        End Sub

#End Region

#Region "TableNode"
        Private myTableNode As TableNodeBase
        ''' <summary>
        ''' The model node this tree node shows; assigning it immediately refreshes the caption, the
        ''' icon key and the in-use styling.
        ''' </summary>
        Public Property TableNode() As TableNodeBase
            Get
                Return myTableNode
            End Get
            Set(ByVal value As TableNodeBase)
                If value Is Nothing Then
                    Throw New ArgumentNullException("TableNode")
                End If

                myTableNode = value
                SetText()
                SetIcon()
                CheckInUse()
            End Set
        End Property
#End Region

#Region "FillChildren"
        ''' <summary>
        ''' Builds the tree children for this node's valid references only once, when no children
        ''' exist yet, so repeated expansion never duplicates them.
        ''' </summary>
        Private Sub FillChildrenOneLevelOnly()
            If Me.Nodes.Count = 0 Then
                Dim validReference As ValidReference
                For Each validReference In Me.TableNode.Nodes.ValidReferences
                    ' Reuses a reference node already present in the model; otherwise one is added
                    ' to the model node so the tree node has something to wrap.
                    Dim ReferenceNode As ReferenceNodeBase = Me.TableNode.Nodes.Item(validReference)
                    If ReferenceNode Is Nothing Then
                        ReferenceNode = Me.TableNode.Nodes.Add(validReference)
                    End If
                    Dim newTreeNode As New TableNodeTreeNode(ReferenceNode)
                    Me.Nodes.Add(newTreeNode)
                    ' CheckInUse runs after the Add so the new node already has a TreeView and can
                    ' take its font from it.
                    newTreeNode.CheckInUse()
                Next
            End If
        End Sub

        ''' <summary>
        ''' Fills this level and, for each child, the level below it, so every child already has
        ''' children of its own and shows an expand glyph before the user opens it.
        ''' </summary>
        Public Sub FillChildren()
            FillChildrenOneLevelOnly()

            Dim treeNode As TableNodeTreeNode
            For Each treeNode In Me.Nodes
                treeNode.FillChildrenOneLevelOnly()
            Next
        End Sub

        ''' <summary>
        ''' Walks up to the root first and then links each parent's model node to its child, so a
        ''' used node is reachable from the query root through the whole chain of joins.
        ''' </summary>
        Private Sub EnsureJoinedTablePath()
            If Me.Parent IsNot Nothing Then
                Dim treeNode As TableNodeTreeNode = DirectCast(Me.Parent, TableNodeTreeNode)
                treeNode.EnsureJoinedTablePath()
                If Not treeNode.TableNode.Nodes.Contains(Me.TableNode) Then
                    treeNode.TableNode.Nodes.Add(Me.TableNode)
                End If
            End If
        End Sub
#End Region

#Region "Style"
        ''' <summary>
        ''' Font cache shared by all tree nodes, indexed by (used, nullable), each index 0 or 1;
        ''' slot (0,0) is never filled because the TreeView's own font is used for that case.
        ''' </summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1814:PreferJaggedArraysOverMultidimensional", MessageId:="Member")> _
        Private Shared myUsedFont As Font(,) = New Font(1, 1) {}

        Private Sub SetIcon()
            Try
                ' No icon hint gives the empty key, which maps to the default table image that
                ' FillCTableIconImageList stores under String.Empty; otherwise the key is the
                ' table name, matching the key used there.
                If TableIconHint.Find(Me.myTableNode.Table.Hints) Is Nothing Then
                    Me.ImageKey = String.Empty
                Else
                    Me.ImageKey = Me.myTableNode.Table.Name
                End If
                Me.SelectedImageKey = Me.ImageKey
            Catch ex1 As OutOfMemoryException
                Logging.Log(ex1)
            Catch ex2 As InvalidOperationException
                Logging.Log(ex2)
            End Try
        End Sub

        ''' <summary>
        ''' Builds the caption: plain friendly name for the root, "&lt; " before detail references
        ''' and "&gt; " before other references, plus the reference's own name in parentheses when
        ''' it differs from its master table's name.
        ''' </summary>
        Private Sub SetText()
            Dim reference As ReferenceNodeBase = TryCast(Me.myTableNode, ReferenceNodeBase)

            Dim text As String

            If reference Is Nothing Then
                text = Me.myTableNode.TableFriendlyName
            Else
                If TypeOf Me.myTableNode Is DetailReferenceNode Then
                    text = "< " & Me.myTableNode.TableFriendlyName
                Else
                    text = "> " & Me.myTableNode.TableFriendlyName
                End If


                ' For example a reference named "Billing address" whose master table is called
                ' "Address" gets " (Billing address)" appended; a reference named like its master
                ' table gets no suffix.
                If reference.Reference.MasterTable.FriendlyName <> reference.Reference.FriendlyName Then
                    text = text & " (" & reference.Reference.FriendlyName & ")"
                End If
            End If


            ' Appends as many spaces as the caption has characters, e.g. a 7-character caption
            ' grows to 14, leaving room for a label drawn in the wider bold NodeFont within bounds
            ' the TreeView measures with its regular font.
            text = text & New String(Convert.ToChar(" "), text.Length)

            ' Assigning only on change keeps the repeated CheckInUse passes from rewriting an
            ' unchanged label.
            If text <> Me.Text Then
                Me.Text = text
            End If
        End Sub
#End Region

#Region "CheckInUse"
        ''' <summary>
        ''' Sets the node font from use and nullability and, for a used node, refreshes the caption
        ''' and links the join path into the model; it does nothing until the node has been added to
        ''' a TreeView, whose font it needs.
        ''' </summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
        Public Sub CheckInUse()
            If Me.TreeView IsNot Nothing Then
                ' CInt(True) is -1 in Visual Basic, so Math.Abs maps True to 1 and False to 0 for
                ' use as array indexes; a used, non-nullable reference gives (1,0) and Bold, an
                ' unused nullable one (0,1) and Italic, a used nullable one (1,1) and Bold plus
                ' Italic.
                Dim a As Integer = Math.Abs(CInt(Me.TableNode.IsUsed))
                Dim b As Integer = Math.Abs(CInt(Me.IsNullableReference()))

                Dim myFont As Font

                If a = 0 AndAlso b = 0 Then
                    myFont = Me.TreeView.Font
                Else
                    If TableNodeTreeNode.myUsedFont(a, b) Is Nothing Then
                        Dim Style As FontStyle
                        If a > 0 Then
                            Style = FontStyle.Bold
                        End If
                        If Me.IsNullableReference() Then
                            Style = Style Or FontStyle.Italic
                        End If
                        TableNodeTreeNode.myUsedFont(a, b) = New Font(Me.TreeView.Font, Style)
                    End If
                    myFont = TableNodeTreeNode.myUsedFont(a, b)
                End If

                ' EnsureJoinedTablePath makes sure a node that carries query settings is attached
                ' to its parents in the model.
                If Me.TableNode.IsUsed Then
                    SetText()
                    EnsureJoinedTablePath()
                End If

                Me.NodeFont = myFont
            End If
        End Sub

        ''' <summary>
        ''' Only reference nodes can be nullable; the root table node always counts as not nullable.
        ''' </summary>
        Private Function IsNullableReference() As Boolean
            Dim referenceTableNode As ReferenceNodeBase = TryCast(Me.TableNode, ReferenceNodeBase)
            If referenceTableNode Is Nothing Then
                Return False
            Else
                Return referenceTableNode.Reference.IsNullable
            End If
        End Function
#End Region

    End Class

    ''' <summary>
    ''' Combo entry pairing a German caption with a group calculation value; ToString supplies the
    ''' caption the combo box displays.
    ''' </summary>
    Private Class GroupCalculationComboObject
        Friend Sub New(ByVal text As String, ByVal value As FieldInfo.GroupCalculationType)
            If String.IsNullOrEmpty(text) Then
                Throw New ArgumentNullException("text")
            End If

            Me.Text = text
            Me.Value = value
        End Sub

        Public Overrides Function ToString() As String
            Return Me.Text
        End Function

        Public ReadOnly Property Text() As String
        Public ReadOnly Property Value() As FieldInfo.GroupCalculationType
    End Class

    ''' <summary>
    ''' Menu item for CAddCondition that carries a factory, so each click creates a fresh condition
    ''' object instead of sharing one instance.
    ''' </summary>
    Private Class ConditionToolStripItem
        Inherits ToolStripMenuItem


        Private myConditionCreator As Func(Of ConditionBase)
        Public Sub New(ByVal text As String, ByVal conditionCreator As Func(Of ConditionBase))
            If String.IsNullOrEmpty(text) Then
                Throw New ArgumentNullException("text")
            End If
            If conditionCreator Is Nothing Then
                Throw New ArgumentNullException("conditionCreator")
            End If

            MyBase.Text = text
            myConditionCreator = conditionCreator
        End Sub

        Public ReadOnly Property ConditionCreator() As Func(Of ConditionBase)
            Get
                Return myConditionCreator
            End Get
        End Property

    End Class
#End Region

    ''' <summary>
    ''' The query being edited; DisplayQuery keeps it at Nothing while it rebuilds the controls, so
    ''' the change handlers fired by that rebuild do not modify the query.
    ''' </summary>
    Private myQueryDefinition As AdHocAnalysis.QueryDefinition

#Region "Mapper"

    ''' <summary>
    ''' Raised after the field display order was reset, letting the host refresh anything that shows
    ''' column order.
    ''' </summary>
    Protected Sub OnFieldDisplayOrderReset()
        RaiseEvent FieldDisplayOrderReset(Me, EventArgs.Empty)
    End Sub

#End Region

#Region "Füllen/Zurücksetzen"
    ''' <summary>
    ''' Registers the default table image under the empty key and one image per table that has an
    ''' icon hint, keyed by table name, for TableNodeTreeNode.SetIcon.
    ''' </summary>
    Private Sub FillCTableIconImageList()
        Dim table As Table

        If DefaultObjects.ApplicationDescription IsNot Nothing AndAlso _
        DefaultObjects.ApplicationDescription.Database IsNot Nothing Then
            Me.CTableIconImageList.Images.Add(String.Empty, My.Resources.DataExplorerTable)
            For Each table In DefaultObjects.ApplicationDescription.Database.Tables
                Dim TableIcon As TableIconHint = TableIconHint.Find(table.Hints)
                If TableIcon IsNot Nothing Then
                    Try
                        Me.CTableIconImageList.Images.Add(table.Name, TableIcon.Icon)
                    Catch ex1 As OutOfMemoryException
                        Logging.Log(ex1)
                    Catch ex2 As InvalidOperationException
                        Logging.Log(ex2)
                    End Try
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Resetting the root combo also resets the tree, field list, field panel and condition inputs
    ''' through the chained Reset calls.
    ''' </summary>
    Private Sub ResetCRootTable()
        With Me.CRootTable
            .DataSource = Nothing
            .SelectedIndex = -1
            .Enabled = False
        End With

        Me.COptions.Enabled = False

        ResetCTableHierarchy()
    End Sub

    Private Sub ResetCTableHierarchy()
        With Me.CTableHierarchy
            .Nodes.Clear()
            .Enabled = False
        End With


        ResetCFields()
    End Sub

    ''' <summary>
    ''' Clears and disables the field list and the node-level combos, then continues with the field
    ''' panel.
    ''' </summary>
    Private Sub ResetCFields()
        Me.CFieldsLabel.Text = "Felder:"

        With Me.CFields
            .DataSource = Nothing
            .Enabled = False
        End With


        ' The join type and node operator go back to their first entry only when no table node is
        ' selected; with a selection they keep their values because FillCFields sets them right
        ' after.
        With Me.CReferenceTableNodeJoinType
            If .Items.Count > 0 Then
                If GetCurrentTableNode() Is Nothing Then
                    .SelectedIndex = 0
                End If
            End If
            .Enabled = False
        End With

        With Me.CTableNodeConditionOperator
            If .Items.Count > 0 Then
                If GetCurrentTableNode() Is Nothing Then
                    .SelectedIndex = 0
                End If
            End If
            .Enabled = False
        End With

        ResetFieldInfo()
    End Sub

    ''' <summary>
    ''' True only when the selected tree node is a reference whose model reports it as part of an
    ''' exists expression; the root node never is.
    ''' </summary>
    Private Function IsCurrentNodePartOfExistsExpression() As Boolean
        Dim refnode As ReferenceNodeBase = TryCast(GetCurrentTableNode(), ReferenceNodeBase)
        If refnode Is Nothing Then
            Return False
        Else
            Return refnode.IsPartOfExistsExpression()
        End If
    End Function

    ''' <summary>
    ''' Disables the field panel; values are cleared only when no field is selected, since
    ''' FillFieldInfo overwrites them for a selected field.
    ''' </summary>
    Private Sub ResetFieldInfo()
        Dim NoFieldInfoSelected As Boolean = (GetCurrentFieldInfo() Is Nothing)
        Dim NodePartOfExistsExpression As Boolean = If(NoFieldInfoSelected, False, IsCurrentNodePartOfExistsExpression())

        ' For nodes inside an exists expression display, grouping and sorting are just disabled,
        ' leaving the values FillFieldInfo forced for such nodes.
        If NodePartOfExistsExpression Then
            CDisplayValue.Enabled = False
            CGroupCalculation.Enabled = False
            CSortDirection.Enabled = False
        Else
            If NoFieldInfoSelected Then
                Me.CFieldInfoLabel.Text = "Feld:"
            End If

            With Me.CDisplayValue
                If NoFieldInfoSelected Then
                    .Checked = False
                End If
                .Enabled = False
            End With

            With Me.CGroupCalculation
                If NoFieldInfoSelected Then
                    .SelectedIndex = -1
                End If
                .Enabled = False
            End With

            With Me.CSortDirection
                If NoFieldInfoSelected Then
                    .SelectedIndex = -1
                End If
                .Enabled = False
            End With
        End If

        ' The condition list, its operators, the add menu and the remove button are always cleared
        ' or disabled, whichever branch ran above.
        With Me.CConditions
            .Items.Clear()
            .Enabled = False
        End With

        With Me.CConditionOperator
            If NoFieldInfoSelected AndAlso Me.CConditionOperator.Items.Count > 0 Then
                .SelectedIndex = 0
            End If
            .Enabled = False
        End With

        With Me.CConditionRelation
            If NoFieldInfoSelected AndAlso Me.CConditionRelation.Items.Count > 0 Then
                .SelectedIndex = 0
            End If
            .Enabled = False
        End With

        With Me.CAddCondition
            .MenuItems.Clear()
            .Enabled = False
        End With


        Me.CRemoveCondition.Enabled = False

        ResetCConditionInputFields()
    End Sub

    ''' <summary>
    ''' Hides the inverted box and rebuilds the input panel with no entry fields, leaving it
    ''' invisible until a condition is selected.
    ''' </summary>
    Private Sub ResetCConditionInputFields()
        Me.CInverted.Visible = False

        With Me.CConditionInputFields
            .ClearEntryControls()
            .CreateEntryControls(ControlUsage.UnboundDialog, False, False, False, True)
            .Visible = False
            .ShortcutGenerator = Nothing
        End With

        Me.CDetermineAtRuntime.Enabled = False
    End Sub

    ''' <summary>
    ''' Fills the root combo from the stored query; while DisplayQuery runs that query is Nothing,
    ''' so this only resets the combo.
    ''' </summary>
    Private Sub FillCRootTable()
        FillCRootTable(myQueryDefinition)
    End Sub

    ''' <summary>
    ''' Binds the possible root tables, limited to important ones when CImportantTablesOnly is
    ''' checked, and enables the options button; a Nothing query leaves everything reset.
    ''' </summary>
    Private Sub FillCRootTable(ByVal query As AdHocAnalysis.QueryDefinition)
        ResetCRootTable()

        If query IsNot Nothing Then
            With Me.CRootTable
                .DataSource = AdHocAnalysis.QueryDefinition.GetPossibleRoots(True, Not Me.CImportantTablesOnly.Checked)
                .DisplayMember = "FriendlyName"
                .Enabled = True
            End With

            Me.COptions.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Puts the query's root node into the tree, builds two levels of children and then restyles
    ''' every node, so existing settings appear bold at once.
    ''' </summary>
    Private Sub FillCTableHierarchy(ByVal query As AdHocAnalysis.QueryDefinition)
        Dim newTreeNode As New TableNodeTreeNode(query.Root)
        Me.CTableHierarchy.Nodes.Add(newTreeNode)
        newTreeNode.CheckInUse()
        newTreeNode.FillChildren()
        Me.CTableHierarchy.Enabled = True

        CheckInUseObjects()
    End Sub

    ''' <summary>
    ''' Runs when the user picks a root table: the query's previous root and all its settings are
    ''' dropped and a new empty root node is created for the chosen table.
    ''' </summary>
    Private Sub FillCTableHierarchy()
        ResetCTableHierarchy()

        With Me.CTableHierarchy
            If Me.myQueryDefinition IsNot Nothing Then
                Me.myQueryDefinition.Root = Nothing

                Dim RootTable As Table = GetCurrentRootTable()
                If RootTable IsNot Nothing Then
                    Me.myQueryDefinition.Root = New AdHocAnalysis.RootTableNode(Me.myQueryDefinition, RootTable)
                    FillCTableHierarchy(myQueryDefinition)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Decides whether a field is listed as itself or as a find view supplement: it becomes a
    ''' supplement only when the table has a find view and the field belongs neither to the table's
    ''' own fields, nor to any supplement field view's result fields, nor to any dynamic field
    ''' supplement.
    ''' </summary>
    Private Shared Function GetFieldOrFindViewSupplement(ByVal table As Table, ByVal field As Field) As INamedObject
        If table.FindView IsNot Nothing AndAlso _
        Not table.Fields.Contains(field) AndAlso _
        (From supp As SupplementFieldView In table.SupplementFieldViews Where supp.ResultFields.Contains(field)).FirstOrDefault() Is Nothing AndAlso _
        (From dynSupp As DynamicFieldSupplementBase In table.DynamicFieldSupplements Where dynSupp.GetDynamicFields().Contains(field)).FirstOrDefault() Is Nothing Then
            Return table.FindView.Supplements(field)
        Else
            Return field
        End If
    End Function

    ''' <summary>
    ''' Lists the usable fields of the selected table node and loads the node's join type and
    ''' condition operator; the list is owner-drawn by CFields_DrawItem.
    ''' </summary>
    Private Sub FillCFields()
        ResetCFields()

        With Me.CFields
            Dim currentTableNode As TableNodeBase = GetCurrentTableNode()

            If currentTableNode IsNot Nothing Then
                Me.CFieldsLabel.Text = "Felder (" & currentTableNode.TableFriendlyName & "):"

                .SelectedIndex = -1
                ' Fields not valid for interactive ad-hoc queries are skipped; each remaining
                ' field is mapped to either a Field or a find view supplement, both drawn through
                ' INamedObject.
                .DataSource = (From field As Field In currentTableNode.FieldInfos.ValidUniquePropertiesCollection
                               Where field.IsValidForInteractiveAdHocQuery
                               Select GetFieldOrFindViewSupplement(currentTableNode.Table, field)).ToList()
                .ValueMember = "Name"
                .DisplayMember = "FriendlyName"
                .Enabled = True

                With Me.CReferenceTableNodeJoinType
                    Dim refnode As ReferenceNodeBase = TryCast(currentTableNode, ReferenceNodeBase)
                    If refnode IsNot Nothing Then
                        ' The combo index is the enum value itself, so the combo's item order must
                        ' match the order of ReferenceNodeJoinType; only reference nodes have a
                        ' join type.
                        .SelectedIndex = CInt(refnode.JoinType)
                        .Enabled = True
                    End If
                End With

                With Me.CTableNodeConditionOperator
                    ' Same index-equals-enum-value mapping for the node's connecting operator.
                    .SelectedIndex = CInt(currentTableNode.ConditionOperator)
                    .Enabled = True
                End With
            End If
        End With
    End Sub

    ''' <summary>
    ''' A field can take value conditions when it is searchable itself or when it is counted, since
    ''' a count is a number even for fields that cannot be searched.
    ''' </summary>
    Private Function IsFieldInfoSearchable(ByVal info As AdHocAnalysis.FieldInfo) As Boolean
        If info Is Nothing Then
            Return False
        Else
            Return (info.Field.IsSearchable OrElse _
            (info.GroupCalculation = AdHocAnalysis.FieldInfo.GroupCalculationType.Count))
        End If
    End Function

    ''' <summary>
    ''' Loads the selected field's settings into the field panel and then fills its condition list;
    ''' with no field selected only the reset remains.
    ''' </summary>
    Private Sub FillFieldInfo()
        ResetFieldInfo()

        Dim currentFieldInfo As AdHocAnalysis.FieldInfo = GetCurrentFieldInfo()

        If currentFieldInfo IsNot Nothing Then
            ' Display is offered only when the field or supplement can be displayed at all; a
            ' checked box is forced off otherwise.
            Dim CurrentFieldOrFindViewSupplementIsVisible As Boolean = currentFieldInfo.IsDisplayingPossible
            Dim currentFindViewSupplement As FindViewSupplementBase = GetCurrentFindViewSupplement()

            If currentFindViewSupplement Is Nothing Then
                Me.CFieldInfoLabel.Text = "Feld " & currentFieldInfo.Field.FriendlyName & ":"
            Else
                Me.CFieldInfoLabel.Text = "Zusatzfilter " & currentFindViewSupplement.FriendlyName & ":"
            End If

            Dim NodePartOfExistsExpression As Boolean = IsCurrentNodePartOfExistsExpression()
            If NodePartOfExistsExpression Then
                ' Nodes inside an exists expression cannot display values, so display is switched
                ' off and grouping and sorting are set to their first entries; changing Checked
                ' raises CheckedChanged, which stores the value through StoreDisplayValue and may
                ' re-enter this method once.
                Me.CDisplayValue.Checked = False
                If Me.CGroupCalculation.Items.Count > 0 Then
                    Me.CGroupCalculation.SelectedIndex = 0
                End If
                Me.CSortDirection.SelectedIndex = 0
            Else
                With Me.CDisplayValue
                    .Checked = CurrentFieldOrFindViewSupplementIsVisible AndAlso currentFieldInfo.DisplayValue
                    .Enabled = CurrentFieldOrFindViewSupplementIsVisible
                End With

                ' The calculation list is rebuilt per field: "Feldinhalt" and "Anzahl" always, sum
                ' and average only for fields supporting statistics, minimum and maximum only for
                ' fields supporting them.
                With Me.CGroupCalculation
                    .SuspendLayout()
                    .Items.Clear()
                    .Items.Add(New GroupCalculationComboObject("Feldinhalt", AdHocAnalysis.FieldInfo.GroupCalculationType.None))
                    .Items.Add(New GroupCalculationComboObject("Anzahl", AdHocAnalysis.FieldInfo.GroupCalculationType.Count))
                    If currentFieldInfo.SupportsStatisticalComputations Then
                        .Items.Add(New GroupCalculationComboObject("Summe", AdHocAnalysis.FieldInfo.GroupCalculationType.Sum))
                        .Items.Add(New GroupCalculationComboObject("Mittelwert", AdHocAnalysis.FieldInfo.GroupCalculationType.Average))
                    End If
                    If currentFieldInfo.SupportsMinMaxComputations Then
                        .Items.Add(New GroupCalculationComboObject("Minimum", AdHocAnalysis.FieldInfo.GroupCalculationType.Minimum))
                        .Items.Add(New GroupCalculationComboObject("Maximum", AdHocAnalysis.FieldInfo.GroupCalculationType.Maximum))
                    End If
                    ' Selecting the stored calculation raises SelectedIndexChanged, which writes
                    ' the same value back through StoreGroupCalculation and refreshes the
                    ' add-condition menu.
                    .SelectedItem = (From item In .Items.Cast(Of Object)() Where DirectCast(item, GroupCalculationComboObject).Value = currentFieldInfo.GroupCalculation).First()
                    .Enabled = currentFieldInfo.DisplayValue
                    .ResumeLayout()
                End With

                With Me.CSortDirection
                    ' Sorting is enabled only for displayed fields that allow sorting; the combo
                    ' index again equals the enum value.
                    .SelectedIndex = CInt(currentFieldInfo.SortDirection)
                    .Enabled = currentFieldInfo.DisplayValue AndAlso currentFieldInfo.IsSortingPossible
                End With
            End If

            ' Operator and relation between the field's conditions can be edited only when the
            ' field can take value conditions.
            With Me.CConditionOperator
                .SelectedIndex = CInt(currentFieldInfo.ConditionOperator)
                .Enabled = IsFieldInfoSearchable(currentFieldInfo)
            End With

            With Me.CConditionRelation
                .SelectedIndex = CInt(currentFieldInfo.ConditionRelation)
                .Enabled = IsFieldInfoSearchable(currentFieldInfo)
            End With

            FillCConditions()
        End If
    End Sub


    ''' <summary>
    ''' Offers the condition kinds that fit the current field, its type and its group calculation;
    ''' the add button stays disabled if nothing is offered.
    ''' </summary>
    Private Sub FillCAddConditionMenuItems()
        Dim fieldInfo As AdHocAnalysis.FieldInfo = GetCurrentFieldInfo()

        With Me.CAddCondition.MenuItems
            .Clear()

            ' A plain field gets value tests; a find view supplement gets only the supplement
            ' filter, handled in the Else branch.
            If GetCurrentFindViewSupplement() Is Nothing Then
                If fieldInfo.Field.IsSearchable Then
                    ' Boolean fields start their equality test with False; fields that are not
                    ' searchable can only be tested for existence.
                    If TypeOf fieldInfo.Field Is FieldTypes.BooleanField Then
                        .Add(New ConditionToolStripItem(EqualsConditionText, _
                            Function() New EqualsCondition(False)))
                    Else
                        .Add(New ConditionToolStripItem(EqualsConditionText, _
                            Function() New EqualsCondition()))
                    End If
                Else
                    .Add(New ConditionToolStripItem(EqualsNullConditionText, _
                        Function() New IsNullCondition()))
                End If

                If TypeOf fieldInfo.Field Is FieldTypes.StringField Then
                    .Add(New ConditionToolStripItem(StringLikeConditionText, _
                        Function() New StringLikeCondition()))
                End If

                If TypeOf fieldInfo.Field Is RangeValidatingField Then
                    .Add(New ConditionToolStripItem(RangeConditionText, _
                        Function() New RangeCondition()))
                End If

                ' Grouped fields also get aggregate variants, marked with IsAggregateCondition so
                ' they apply to the calculated value rather than the raw field.
                If fieldInfo.GroupCalculation <> AdHocAnalysis.FieldInfo.GroupCalculationType.None Then
                    .Add(New ConditionToolStripItem(fieldInfo.GetGroupCalculationFriendlyPrefix() & "- " & EqualsConditionText, _
                        Function()
                            Dim result As New EqualsCondition()
                            result.IsAggregateCondition = True
                            Return result
                        End Function))

                    ' Calculations ordered at or below Average, and any calculation on a
                    ' range-validating field, get an aggregate range test; otherwise calculations
                    ' from Minimum upward on a string field get an aggregate pattern test.
                    If fieldInfo.GroupCalculation <= AdHocAnalysis.FieldInfo.GroupCalculationType.Average OrElse _
                        TypeOf fieldInfo.Field Is RangeValidatingField Then
                        .Add(New ConditionToolStripItem(fieldInfo.GetGroupCalculationFriendlyPrefix() & "- " & RangeConditionText, _
                            Function()
                                Dim result As New RangeCondition()
                                result.IsAggregateCondition = True
                                Return result
                            End Function))
                    ElseIf fieldInfo.GroupCalculation >= AdHocAnalysis.FieldInfo.GroupCalculationType.Minimum AndAlso _
                        TypeOf fieldInfo.Field Is FieldTypes.StringField Then
                        .Add(New ConditionToolStripItem(fieldInfo.GetGroupCalculationFriendlyPrefix() & "- " & StringLikeConditionText, _
                            Function()
                                Dim result As New StringLikeCondition()
                                result.IsAggregateCondition = True
                                Return result
                            End Function))
                    End If
                End If
            Else
                .Add(New ConditionToolStripItem(FindViewSupplementConditionText, _
                    Function() New FindViewSupplementCondition()))
            End If
        End With

        Me.CAddCondition.Enabled = (Me.CAddCondition.MenuItems.Count > 0)
    End Sub

    ''' <summary>
    ''' Reloads the condition list of the current field and the add menu; afterwards nothing is
    ''' selected, so the remove button is disabled and the input panel is reset.
    ''' </summary>
    Private Sub FillCConditions()
        Me.CConditions.Items.Clear()

        Dim fieldInfo As AdHocAnalysis.FieldInfo = GetCurrentFieldInfo()

        With Me.CConditions
            .DisplayMember = "Description"

            Dim condition As ConditionBase
            For Each condition In fieldInfo.Conditions
                .Items.Add(condition)
            Next

            .Enabled = True
        End With

        FillCAddConditionMenuItems()

        EnableDisableCRemoveCondition()
        ResetCConditionInputFields()
    End Sub

    ''' <summary>
    ''' Shows the selected condition's inverted flag and, for fields that take value conditions, one
    ''' entry control per input field loaded with the condition's stored values.
    ''' </summary>
    Private Sub FillCConditionInputFields()
        ResetCConditionInputFields()

        Dim condition As ConditionBase = GetCurrentCondition()
        Dim fieldInfo As AdHocAnalysis.FieldInfo = GetCurrentFieldInfo()

        If condition Is Nothing Then
            Me.CDetermineAtRuntime.Enabled = False
        Else
            Me.CInverted.Checked = condition.Inverted
            Me.CInverted.Visible = True
            ' Entry fields must be registered before CreateEntryControls builds the controls, and
            ' values can be set only after the controls exist.
            If IsFieldInfoSearchable(GetCurrentFieldInfo()) Then
                With Me.CConditionInputFields
                    Dim inputField As InputField
                    For Each inputField In condition.InputFields
                        .EntryFields.Add(inputField.Field, True)
                    Next

                    ' Boolean equality uses the unbound dialog layout; every other case uses the
                    ' search dialog layout.
                    If TypeOf GetCurrentFieldInfo().Field Is FieldTypes.BooleanField AndAlso TypeOf condition Is EqualsCondition Then
                        .CreateEntryControls(ControlUsage.UnboundDialog, False, False, False, True)
                    Else
                        .CreateEntryControls(ControlUsage.SearchDialog, False, False, False, True)
                    End If

                    For Each inputField In condition.InputFields
                        .FieldValue(inputField.Field) = condition.DatabaseValue(inputField)
                    Next

                    .Visible = True
                End With
            End If

            ' Runtime determination makes sense only for conditions that have input values.
            Me.CDetermineAtRuntime.Enabled = (condition.InputFields.Count > 0)
        End If
    End Sub


#End Region

#Region "Enable/Disable"

    Private Sub EnableDisableCRemoveCondition()
        Me.CRemoveCondition.Enabled = (GetCurrentCondition() IsNot Nothing)
    End Sub
#End Region

#Region "CheckInUse"
    ''' <summary>
    ''' Depth-first pass that restyles every tree node; each node in the tree must be a
    ''' TableNodeTreeNode, since the loop variable is typed that way.
    ''' </summary>
    Private Sub CheckInUseObjects(ByVal nodes As TreeNodeCollection)
        Dim node As TableNodeTreeNode
        For Each node In nodes
            node.CheckInUse()
            Me.CheckInUseObjects(node.Nodes)
        Next
    End Sub

    ''' <summary>
    ''' Restyles the whole tree and then invalidates the owner-drawn field list so its bold and
    ''' italic fonts are redrawn as well.
    ''' </summary>
    Private Sub CheckInUseObjects()
        Me.CheckInUseObjects(Me.CTableHierarchy.Nodes)
        Me.CheckInUseObjects(Me.CTableHierarchy.Nodes)

        Me.CFields.Invalidate()
    End Sub
#End Region

#Region "Aktuelle Objekte"
    ''' <summary>
    ''' Reassigning the item at its own index makes the list redraw the condition's Description
    ''' after an edit.
    ''' </summary>
    Private Sub RefreshCConditions()
        Dim selectedindex As Integer = Me.CConditions.SelectedIndex

        If selectedindex >= 0 Then
            ' Reassigning the item can raise SelectedIndexChanged, which would rebuild the input
            ' controls while the user is typing in them; the flag suppresses that, and Finally
            ' clears it even if the assignment throws.
            myIgnoreCConditionsSelectedIndexChanged = True
            Try
                Me.CConditions.Items(selectedindex) = GetCurrentCondition()
            Finally
                myIgnoreCConditionsSelectedIndexChanged = False
            End Try
        End If

        Me.CheckInUseObjects()
    End Sub

    Private Function GetCurrentRootTable() As Table
        If Me.CRootTable.SelectedIndex < 0 Then
            Return Nothing
        Else
            Return DirectCast(Me.CRootTable.SelectedItem, Table)
        End If
    End Function

    ''' <summary>
    ''' Returns the model node of the selected tree node, or Nothing when no node is selected.
    ''' </summary>
    Private Function GetCurrentTableNode() As TableNodeBase
        If Me.CTableHierarchy.SelectedNode Is Nothing Then
            Return Nothing
        Else
            Return DirectCast(Me.CTableHierarchy.SelectedNode, TableNodeTreeNode).TableNode
        End If
    End Function

    Private WithEvents myCurrentFieldInfoConditions As AdHocAnalysis.ConditionBaseCollection
    ''' <summary>
    ''' Returns the settings of the selected field on the selected table node, creating and adding
    ''' them to the node when missing, so even looking at a field adds a FieldInfo to the query.
    ''' </summary>
    Private Function GetCurrentFieldInfo() As AdHocAnalysis.FieldInfo
        Dim currentTableNode As TableNodeBase = GetCurrentTableNode()

        If currentTableNode Is Nothing Then
            Me.myCurrentFieldInfoConditions = Nothing
            Return Nothing
        Else
            If Me.CFields.SelectedIndex < 0 Then
                Me.myCurrentFieldInfoConditions = Nothing
                Return Nothing
            Else
                Dim TheField As Field

                ' For a find view supplement the FieldInfo is keyed by its template field; plain
                ' fields are used directly.
                Dim Supplement As FindViewSupplementBase = TryCast(Me.CFields.SelectedItem, FindViewSupplementBase)

                If Supplement Is Nothing Then
                    TheField = DirectCast(Me.CFields.SelectedItem, Field)
                Else
                    TheField = Supplement.Template
                End If

                Dim info As AdHocAnalysis.FieldInfo = currentTableNode.FieldInfos(TheField)
                If info Is Nothing Then
                    info = currentTableNode.FieldInfos.Add(TheField)
                End If
                ' Rebinding the WithEvents field makes AggregateConditionsRemoved follow only the
                ' conditions of the field currently shown.
                Me.myCurrentFieldInfoConditions = info.Conditions
                Return info
            End If
        End If
    End Function

    Private Function GetCurrentFindViewSupplement() As FindViewSupplementBase
        If Me.CFields.SelectedIndex < 0 Then
            Return Nothing
        Else
            Return TryCast(Me.CFields.SelectedItem, FindViewSupplementBase)
        End If
    End Function

    ''' <summary>
    ''' Returns the selected condition of the current field; it is Nothing when no field or no list
    ''' entry is selected.
    ''' </summary>
    Private Function GetCurrentCondition() As ConditionBase
        Dim currentFieldInfo As AdHocAnalysis.FieldInfo = GetCurrentFieldInfo()

        If currentFieldInfo Is Nothing Then
            Return Nothing
        Else
            If Me.CConditions.SelectedIndex < 0 Then
                Return Nothing
            Else
                Return DirectCast(Me.CConditions.SelectedItem, ConditionBase)
            End If
        End If
    End Function
#End Region

#Region "Setter CFields"
    ''' <summary>
    ''' Writes the display checkbox into the current field and enables grouping and sorting only for
    ''' displayed fields.
    ''' </summary>
    Private Sub StoreDisplayValue()
        Dim fieldInfo As AdHocAnalysis.FieldInfo = GetCurrentFieldInfo()
        If fieldInfo IsNot Nothing Then
            fieldInfo.DisplayValue = Me.CDisplayValue.Checked
            Me.CGroupCalculation.Enabled = fieldInfo.DisplayValue
            Me.CSortDirection.Enabled = fieldInfo.DisplayValue AndAlso fieldInfo.IsSortingPossible

            ' Turning display off refills the whole panel so grouping, sorting and the condition
            ' menu reflect the field's changed state.
            If Not fieldInfo.DisplayValue Then
                FillFieldInfo()
            End If

            Me.CheckInUseObjects()
        Else
            Me.CGroupCalculation.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Stores the chosen calculation; the add-condition menu is rebuilt because aggregate
    ''' conditions depend on the calculation.
    ''' </summary>
    Private Sub StoreGroupCalculation()
        If Me.CGroupCalculation.SelectedIndex >= 0 Then
            Dim fieldInfo As AdHocAnalysis.FieldInfo = GetCurrentFieldInfo()
            If fieldInfo IsNot Nothing Then
                fieldInfo.GroupCalculation = DirectCast(Me.CGroupCalculation.SelectedItem, GroupCalculationComboObject).Value
                Me.CheckInUseObjects()


                FillCAddConditionMenuItems()
            End If
        End If
    End Sub

    Private Sub StoreSortDirection()
        If Me.CSortDirection.SelectedIndex >= 0 Then
            Dim fieldInfo As AdHocAnalysis.FieldInfo = GetCurrentFieldInfo()
            If fieldInfo IsNot Nothing Then
                ' The combo index is cast directly to the sort direction enum, so both must list
                ' their values in the same order.
                fieldInfo.SortDirection = CType(Me.CSortDirection.SelectedIndex, AdHocAnalysis.FieldInfo.SortDirectionType)
                Me.CheckInUseObjects()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the operator that connects the current field's conditions; the index is cast straight
    ''' to the enum.
    ''' </summary>
    Private Sub CConditionOperator_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CConditionOperator.SelectedIndexChanged
        Dim fieldInfo As AdHocAnalysis.FieldInfo = GetCurrentFieldInfo()
        If fieldInfo IsNot Nothing Then
            fieldInfo.ConditionOperator = CType(Me.CConditionOperator.SelectedIndex, ConditionBuilder.ConnectingOperator)
        End If
    End Sub

    Private Sub CConditionRelation_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CConditionRelation.SelectedIndexChanged
        Dim fieldInfo As AdHocAnalysis.FieldInfo = GetCurrentFieldInfo()
        If fieldInfo IsNot Nothing Then
            fieldInfo.ConditionRelation = CType(Me.CConditionRelation.SelectedIndex, AdHocAnalysis.FieldInfo.ConditionRelationType)
        End If
    End Sub

#End Region

#Region "Setter CConditionInputFields"
    ''' <summary>
    ''' Stores the inverted flag and refreshes the condition's caption in the list.
    ''' </summary>
    Private Sub StoreInverted()
        Dim condition As ConditionBase = GetCurrentCondition()
        If condition IsNot Nothing Then
            condition.Inverted = CInverted.Checked
            Me.RefreshCConditions()
        End If
    End Sub

    ''' <summary>
    ''' Stores an edited input value only when every entry control holds a valid value; invalid
    ''' input leaves the condition unchanged but the list is still refreshed.
    ''' </summary>
    Private Sub StoreInputFieldDatabaseValue(ByVal dataControl As IDataControl, ByVal entryField As FieldEntry.EntryField)
        If Me.CConditionInputFields.CheckValues(False) Then
            Dim condition As ConditionBase = GetCurrentCondition()
            condition.DatabaseValue(condition.InputFields(entryField.Field)) = dataControl.DatabaseValue
        End If
        RefreshCConditions()
    End Sub

#End Region

#Region "Add/Remove Condition"
    ''' <summary>
    ''' Creates a condition through the menu item's factory, adds it to the current field and
    ''' selects it, which fills the input controls through SelectedIndexChanged.
    ''' </summary>
    Private Sub AddCondition(ByVal item As ConditionToolStripItem)
        Dim fieldInfo As AdHocAnalysis.FieldInfo = GetCurrentFieldInfo()
        Dim condition As ConditionBase = item.ConditionCreator.Invoke()
        fieldInfo.Conditions.Add(condition)

        FillCConditions()
        Me.CConditions.SelectedItem = condition

        ' Focus goes to the first input control, or to the inverted box when no entry control was
        ' built, as happens for fields that cannot take value conditions.
        If condition.InputFields.Count > 0 Then
            Dim firstControl As Control = Me.CConditionInputFields.EntryControl(condition.InputFields(0).Field)
            If firstControl Is Nothing Then
                firstControl = Me.CInverted
            End If
            firstControl.Focus()
        End If

        CheckInUseObjects()
    End Sub

    ''' <summary>
    ''' Removes the selected condition; after the refill nothing is selected, so the input panel is
    ''' rebuilt empty.
    ''' </summary>
    Private Sub RemoveCurrentCondition()
        Dim condition As ConditionBase = GetCurrentCondition()
        If condition IsNot Nothing Then
            Dim fieldInfo As AdHocAnalysis.FieldInfo = GetCurrentFieldInfo()
            fieldInfo.Conditions.Remove(condition)

            FillCConditions()
            FillCConditionInputFields()

            CheckInUseObjects()
        End If
    End Sub
#End Region

#Region "Queries"
    ''' <summary>
    ''' Rebuilds every control for the given query; myQueryDefinition stays Nothing until the end so
    ''' the change handlers fired on the way leave the query untouched, in particular
    ''' CRootTable_SelectedIndexChanged does not replace query.Root with a fresh node.
    ''' </summary>
    Private Sub DisplayQuery(ByVal query As AdHocAnalysis.QueryDefinition)
        myQueryDefinition = Nothing
        ResetCRootTable()

        If query IsNot Nothing Then
            ' The filter stays on when there is no root yet or when the root is among the
            ' important tables; otherwise it is switched off so the root table appears in the
            ' combo.
            Me.CImportantTablesOnly.Checked = (query.Root Is Nothing OrElse _
                AdHocAnalysis.QueryDefinition.GetPossibleRoots(True, False).Contains(query.Root.Table))
            FillCRootTable(query)

            If query.Root Is Nothing Then
                Me.CRootTable.SelectedIndex = -1
                Me.CRootTable.Focus()
            Else
                Me.CRootTable.SelectedItem = query.Root.Table
                FillCTableHierarchy(query)
                Me.CTableHierarchy.Focus()
            End If

            myQueryDefinition = query
        End If
    End Sub
#End Region

#Region "Grundfunktionalität"

    ''' <summary>
    ''' Builds the icon list and the options menu once the control loads; the ignore-restrictions
    ''' item is shown only when the database defines arbitrary restrictions.
    ''' </summary>
    Private Sub AdHocAnalysisQueryDesignerControl_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        FillCTableIconImageList()


        If DefaultObjects.ApplicationDescription Is Nothing OrElse _
            DefaultObjects.ApplicationDescription.Database.ArbitraryRestrictions.Count = 0 Then
            Me.COptionItemIgnoreArbitraryRestrictions.Visible = False
        Else
            ' Joins the restriction names with ", ", e.g. two restrictions named A and B give the
            ' caption "Ignorieren: A, B".
            Dim ArbitraryRestrictions As New System.Text.StringBuilder()
            Dim ArbitraryRestriction As ArbitraryRestriction
            For Each ArbitraryRestriction In DefaultObjects.ApplicationDescription.Database.ArbitraryRestrictions
                If ArbitraryRestrictions.Length > 0 Then
                    ArbitraryRestrictions.Append(", ")
                End If
                ArbitraryRestrictions.Append(ArbitraryRestriction.FriendlyName)
            Next
            Me.COptionItemIgnoreArbitraryRestrictions.Text = "Ignorieren: " & ArbitraryRestrictions.ToString()
            Me.COptionItemIgnoreArbitraryRestrictions.Visible = True
        End If

        Me.COptions.MenuItems.Add(Me.COptionItemSuppressDuplicates)
        Me.COptions.MenuItems.Add(Me.COptionItemIncludeStatistics)
        Me.COptions.MenuItems.Add(Me.COptionItemTopTen)
        Me.COptions.MenuItems.Add(Me.COptionItemResetColumnIndexes)
        Me.COptions.MenuItems.Add(Me.COptionItemIgnoreArbitraryRestrictions)


    End Sub

    Public Sub New()

        ' Dieser Aufruf ist für Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.CFields.ItemHeight = VisualStyleForm.ScaleForUser(Me.CFields.ItemHeight)

        ' The input panel gets no shortcut generator of its own; UseShortcutGenerator registers
        ' the designer's fixed controls instead.
        Me.CConditionInputFields.ShortcutGenerator = Nothing
    End Sub

    ''' <summary>
    ''' Setting the query goes through DisplayQuery, so the getter returns Nothing while the
    ''' controls are being rebuilt.
    ''' </summary>
    Public Property QueryDefinition() As AdHocAnalysis.QueryDefinition
        Get
            Return Me.myQueryDefinition
        End Get
        Set(ByVal value As AdHocAnalysis.QueryDefinition)
            DisplayQuery(value)
        End Set
    End Property


    Public Event FieldDisplayOrderReset As EventHandler

    ''' <summary>
    ''' Registers this control's labelled inputs and buttons with the caller's shortcut generator; a
    ''' Nothing generator throws.
    ''' </summary>
    Public Sub UseShortcutGenerator(ByVal generator As ShortcutGenerator)
        If generator Is Nothing Then
            Throw New ArgumentNullException("generator")
        End If

        generator.Add(Me.CStartTableLabel)
        generator.Add(Me.CImportantTablesOnly)
        generator.Add(Me.COptions)
        generator.Add(Me.CDisplayValue)
        generator.Add(Me.CConditionsLabel)
        generator.Add(Me.CAddCondition)
        generator.Add(Me.CRemoveCondition)
        generator.Add(Me.CInverted)
        generator.Add(Me.CDetermineAtRuntime)
    End Sub

#End Region

    ''' <summary>
    ''' Picking a root table discards the previous hierarchy through FillCTableHierarchy.
    ''' </summary>
    Private Sub CRootTable_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CRootTable.SelectedIndexChanged
        FillCTableHierarchy()
    End Sub

    Private Sub CImportantTablesOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CImportantTablesOnly.CheckedChanged
        FillCRootTable()
    End Sub

    ''' <summary>
    ''' Fills the next level below the expanding node's children, so they in turn show expand
    ''' glyphs.
    ''' </summary>
    Private Sub CTableHierarchy_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles CTableHierarchy.BeforeExpand
        Dim tableNodeTreeNode As TableNodeTreeNode = DirectCast(e.Node, TableNodeTreeNode)
        tableNodeTreeNode.FillChildren()
    End Sub

    Private Sub CTableHierarchy_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles CTableHierarchy.AfterSelect
        FillCFields()
    End Sub

    ''' <summary>
    ''' The option check marks are read from the query each time the menu opens; the click handlers
    ''' only toggle the query's properties.
    ''' </summary>
    Private Sub COptions_ButtonMenuDropDown(ByVal sender As Object, ByVal e As EventArgs) Handles COptions.ButtonMenuDropDown
        Me.COptionItemSuppressDuplicates.Checked = Me.myQueryDefinition.SuppressDuplicates
        Me.COptionItemIncludeStatistics.Checked = myQueryDefinition.IncludeStatistics
        ' The top-n option counts as active whenever the top clause is anything other than all
        ' rows.
        Me.COptionItemTopTen.Checked = (myQueryDefinition.TopClause <> TopClauseStyle.AllRows)
        Me.COptionItemIgnoreArbitraryRestrictions.Checked = Me.myQueryDefinition.IgnoreArbitraryRestrictions
    End Sub

    ''' <summary>
    ''' Owner-draws each field entry: bold when the field has a FieldInfo that is used, italic for
    ''' nullable plain fields, and find view supplements in square brackets.
    ''' </summary>
    Private Sub CFields_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles CFields.DrawItem
        e.DrawBackground()

        Dim stuff As Object = Me.CFields.Items(e.Index)
        Dim namedObject As INamedObject = DirectCast(stuff, INamedObject)
        Dim field As Field = TryCast(stuff, Field)
        Dim FindViewSupplement As FindViewSupplementBase = TryCast(stuff, FindViewSupplementBase)
        Dim TheField As Field

        If field Is Nothing Then
            TheField = FindViewSupplement.Template
        Else
            TheField = field
        End If

        Dim myFont As Font

        ' This is a lookup only; unlike GetCurrentFieldInfo, drawing never adds a FieldInfo to the
        ' node.
        Dim fieldInfo As AdHocAnalysis.FieldInfo = Me.GetCurrentTableNode().FieldInfos(TheField)

        ' Supplements are never drawn italic because nullability is checked only for plain fields.
        If fieldInfo Is Nothing OrElse Not fieldInfo.IsUsed Then
            If field IsNot Nothing AndAlso field.IsNullable Then
                If myNullableFieldListFont Is Nothing Then
                    myNullableFieldListFont = New Font(e.Font, FontStyle.Italic)
                End If
                myFont = myNullableFieldListFont
            Else
                myFont = e.Font
            End If
        Else
            If field IsNot Nothing AndAlso field.IsNullable Then
                If myUsedNullableFieldListFont Is Nothing Then
                    myUsedNullableFieldListFont = New Font(e.Font, FontStyle.Bold Or FontStyle.Italic)
                End If
                myFont = myUsedNullableFieldListFont
            Else
                If myUsedFieldListFont Is Nothing Then
                    myUsedFieldListFont = New Font(e.Font, FontStyle.Bold)
                End If
                myFont = myUsedFieldListFont
            End If
        End If


        ' The brush is disposed after each item, while the fonts are cached in fields and reused.
        Using pinsel As New SolidBrush(e.ForeColor)
            If FindViewSupplement Is Nothing Then
                e.Graphics.DrawString(namedObject.FriendlyName, myFont, pinsel, New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
            Else
                e.Graphics.DrawString("[" & namedObject.FriendlyName & "]", myFont, pinsel, New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
            End If
        End Using
        e.DrawFocusRectangle()
    End Sub

    Private Sub CFields_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CFields.SelectedIndexChanged
        FillFieldInfo()
    End Sub

    ''' <summary>
    ''' Double-clicking toggles display, which goes through CDisplayValue_CheckedChanged and
    ''' StoreDisplayValue like a click on the box.
    ''' </summary>
    Private Sub CFields_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CFields.DoubleClick
        If Me.CDisplayValue.Enabled Then
            Me.CDisplayValue.Checked = Not Me.CDisplayValue.Checked
        End If
    End Sub

    ''' <summary>
    ''' Stores the join type of a reference node, then rebuilds the field panel against the changed
    ''' node and restyles the tree.
    ''' </summary>
    Private Sub CReferenceTableNodeJoinType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CReferenceTableNodeJoinType.SelectedIndexChanged
        Dim tableNode As ReferenceNodeBase
        tableNode = TryCast(Me.GetCurrentTableNode(), ReferenceNodeBase)
        If tableNode IsNot Nothing Then
            tableNode.JoinType = CType(Me.CReferenceTableNodeJoinType.SelectedIndex, AdHocAnalysis.ReferenceNodeJoinType)

            FillFieldInfo()

            Me.CheckInUseObjects()
        End If
    End Sub

    Private Sub CTableNodeConditionOperator_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CTableNodeConditionOperator.SelectedIndexChanged
        Dim tableNode As TableNodeBase = GetCurrentTableNode()
        If tableNode IsNot Nothing Then
            tableNode.ConditionOperator = CType(Me.CTableNodeConditionOperator.SelectedIndex, ConditionBuilder.ConnectingOperator)
        End If
    End Sub

    Private Sub CDisplayValue_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CDisplayValue.CheckedChanged
        StoreDisplayValue()
    End Sub

    Private Sub CGroupCalculation_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CGroupCalculation.SelectedIndexChanged
        StoreGroupCalculation()
    End Sub

    Private Sub CSortDirection_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CSortDirection.SelectedIndexChanged
        StoreSortDirection()
    End Sub

    Private Sub CAddCondition_ButtonMenuItemClicked(ByVal sender As Object, ByVal e As ButtonMenuItemClickedEventArgs) Handles CAddCondition.ButtonMenuItemClicked
        AddCondition(DirectCast(e.Item, ConditionToolStripItem))
    End Sub

    ''' <summary>
    ''' Toggles the query flag directly; the menu shows the new state when it is next opened.
    ''' </summary>
    Private Sub COptionItemSuppressDuplicates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles COptionItemSuppressDuplicates.Click
        Me.myQueryDefinition.SuppressDuplicates = Not Me.myQueryDefinition.SuppressDuplicates
    End Sub

    Private Sub COptionItemIncludeStatistics_Click(ByVal sender As Object, ByVal e As EventArgs) Handles COptionItemIncludeStatistics.Click
        Me.myQueryDefinition.IncludeStatistics = Not Me.myQueryDefinition.IncludeStatistics
    End Sub

    ''' <summary>
    ''' The top-n settings are copied into the query only when the wizard finishes successfully.
    ''' </summary>
    Private Sub COptionItemTopTen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles COptionItemTopTen.Click
        Dim TopTenWizard As New AdHocAnalysisTopTenWizard(Me.myQueryDefinition)
        If ApplicationCompleter.DefaultApplicationCompleter.InvokeWizard(TopTenWizard) Then
            Me.myQueryDefinition.TopClause = TopTenWizard.TopClause
            Me.myQueryDefinition.TopClauseNumber = TopTenWizard.TopClauseNumber
        End If
    End Sub

    ''' <summary>
    ''' Resets the stored display order in the query and then tells the host through
    ''' FieldDisplayOrderReset.
    ''' </summary>
    Private Sub COptionItemResetColumnIndexes_Click(ByVal sender As Object, ByVal e As EventArgs) Handles COptionItemResetColumnIndexes.Click
        Me.myQueryDefinition.ResetFieldDisplayOrder()
        OnFieldDisplayOrderReset()
    End Sub

    Private Sub COptionItemIgnoreArbitraryRestrictions_Click(ByVal sender As Object, ByVal e As EventArgs) Handles COptionItemIgnoreArbitraryRestrictions.Click
        Me.myQueryDefinition.IgnoreArbitraryRestrictions = Not Me.myQueryDefinition.IgnoreArbitraryRestrictions
    End Sub

    ''' <summary>
    ''' Set by RefreshCConditions while it replaces a list entry, so the selection handler below
    ''' ignores that change.
    ''' </summary>
    Private myIgnoreCConditionsSelectedIndexChanged As Boolean
    ''' <summary>
    ''' A real selection change updates the remove button and loads the selected condition's input
    ''' controls.
    ''' </summary>
    Private Sub CConditions_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CConditions.SelectedIndexChanged
        If Not myIgnoreCConditionsSelectedIndexChanged Then
            EnableDisableCRemoveCondition()

            FillCConditionInputFields()
        End If
    End Sub

    Private Sub CRemoveCondition_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CRemoveCondition.Click
        RemoveCurrentCondition()
    End Sub

    Private Sub CInverted_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CInverted.CheckedChanged
        StoreInverted()
    End Sub

    Private Sub CConditionInputFields_DatabaseValueChanged(ByVal sender As Object, ByVal e As FieldEntry.DatabaseValueChangedEventArgs) Handles CConditionInputFields.DatabaseValueChanged
        StoreInputFieldDatabaseValue(e.DataControl, e.EntryField)
    End Sub

    ''' <summary>
    ''' After the wizard changes the condition the list is refilled, which clears the selection, so
    ''' the previous index is selected again, reloading the input controls.
    ''' </summary>
    Private Sub CDetermineAtRuntime_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CDetermineAtRuntime.Click
        Dim condition As ConditionBase = GetCurrentCondition()
        If WizardDialog.InvokeWizard(Me, New AdHocAnalysisRuntimeParameterDefinitionWizard(condition)) Then
            Dim index As Integer = Me.CConditions.SelectedIndex
            FillCConditions()
            Me.CConditions.SelectedIndex = index
        End If
    End Sub

    ''' <summary>
    ''' Raised by the current field's condition collection; the list is refilled so removed
    ''' aggregate conditions disappear from it.
    ''' </summary>
    Private Sub myCurrentFieldInfoConditions_AggregateConditionsRemoved(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles myCurrentFieldInfoConditions.AggregateConditionsRemoved
        FillCConditions()
    End Sub

    ''' <summary>
    ''' Field list fonts created on first use from the font DrawItem supplies and reused for every
    ''' later item.
    ''' </summary>
    Private myUsedFieldListFont As Font
    Private myNullableFieldListFont As Font
    Private myUsedNullableFieldListFont As Font

End Class
