' Provides a reference editor for a self-referencing table: a combo box whose dropdown is a lazily
' loaded tree of the table's rows, so a parent row is picked by browsing the hierarchy. The outer
' control forwards NoEdit and reload requests to the nested combo and keeps its DatabaseValue in
' step with the combo's in both directions through their DatabaseValueChanged events. The tree
' loads its top level on first visibility change and each node's children on first expand,
' replacing a placeholder child. The combo shows the chosen row's description as its single list
' item and opens its own ToolStripDropDown instead of the native list.
Imports System.Drawing
Imports System.Windows.Forms
Imports MiraRex.ApplicationCreator.DataAccessorTypes
Imports MiraRex.ApplicationCreator.FieldTypes

Public Class RecursiveReferenceTableControl
    Inherits ReferenceBoxBase
#Region "System.Object (Overrides)"
#End Region
#Region "System.Windows.Forms.Control (Overrides)"
#End Region
#Region "MiraRex.ApplicationCreator.WinForms.ReferenceBoxBase (Overrides)"
    ''' <summary>
    ''' Refreshes the combo's text and rebuilds the tree's top level; the value held before the
    ''' reload is captured and written back afterwards.
    ''' </summary>
    Public Overrides Sub ReloadReferenceData()
        If IsDisposed Then Return

        Dim oldValue As Object = DBValue

        CtlRecursiveReferenceTreeComboBox.ReloadReferenceData()

        DBValue = oldValue
    End Sub
    Public Overrides Property NoEdit() As Boolean
        Get
            Return MyBase.NoEdit
        End Get
        Set(ByVal value As Boolean)
            MyBase.NoEdit = value
            ' The combo is disabled while NoEdit is True, so the tree dropdown cannot be opened to
            ' change the reference.
            CtlRecursiveReferenceTreeComboBox.Enabled = Not value
        End Set
    End Property
#End Region
#Region "Component Designer"
#End Region
#Region "Event Handlers"
    ''' <summary>
    ''' Combo to control: a pick in the tree is copied up. With the handler below this forms a
    ''' two-way link; the combo's setter ignores a value equal to its current one, so a value echoed
    ''' back stops there.
    ''' </summary>
    Private Sub CtlRecursiveReferenceTreeComboBox_DatabaseValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtlRecursiveReferenceTreeComboBox.DatabaseValueChanged
        DatabaseValue = CtlRecursiveReferenceTreeComboBox.DatabaseValue
    End Sub
    Private Sub RecursiveReferenceTableControl_DatabaseValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DatabaseValueChanged
        CtlRecursiveReferenceTreeComboBox.DatabaseValue = Me.DatabaseValue
    End Sub
    ''' <summary>
    ''' If the combo held a row, writing DBNull raises its DatabaseValueChanged, which the first
    ''' handler copies up, so clearing also reaches this control's DatabaseValue.
    ''' </summary>
    Private Sub RecursiveReferenceTableControl_ClearClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ClearClicked
        CtlRecursiveReferenceTreeComboBox.DatabaseValue = DBNull.Value
        SelectFullContent()
    End Sub

#End Region
    Public Sub New(ByVal hierarchyReference As ReferenceField)
        MyBase.New(ApplicationCompleter.DefaultApplicationCompleter, hierarchyReference)
        InitializeComponent()
        ' Init builds the tree and dropdown for this hierarchy reference and uses the combo field,
        ' so it comes after InitializeComponent.
        CtlRecursiveReferenceTreeComboBox.Init(hierarchyReference)

        ApplicationCreator.WinForms.ApplicationCompleter.DefaultApplicationCompleter.DataChangeNotifier.RegisterForChanges(Me)
    End Sub
    ''' <summary>
    ''' Tree of the referenced table's rows; FindNode treats each row's hierarchy-reference column
    ''' as the key of its parent node.
    ''' </summary>
    Private Class RecursiveReferenceTreeView
        Inherits TreeView

        Friend Class RowNode
            Inherits TreeNode
            Private myTree As RecursiveReferenceTreeView
            Private myPrimaryKey As Guid

            Private myIsPopulated As Boolean

            Public Sub New(ByVal tree As RecursiveReferenceTreeView, ByVal primaryKey As Guid, ByVal rowDescription As String)
                MyBase.New()
                If tree Is Nothing Then
                    Throw New ArgumentNullException("tree")
                End If
                ' Guid.Empty is rejected because NodePrimaryKey uses it to mean no row.
                If primaryKey = Guid.Empty Then
                    Throw New ArgumentNullException("primaryKey")
                End If
                myTree = tree
                myPrimaryKey = primaryKey
                Text = rowDescription
                ' Placeholder child so the expand glyph shows before children are loaded; Populate
                ' clears it, so a row without children shows a glyph until first expanded.
                Me.Nodes.Add("(wird geladen...)")
            End Sub

            Public ReadOnly Property Tree() As RecursiveReferenceTreeView
                Get
                    Return myTree
                End Get
            End Property
            Public ReadOnly Property PrimaryKey() As Guid
                Get
                    Return myPrimaryKey
                End Get
            End Property
            ''' <summary>
            ''' Runs at most once per node. Replaces the placeholder with one RowNode per row the
            ''' DetailTableAccessor returns for this node's key, each labelled with the parent
            ''' table's edit-view description.
            ''' </summary>
            Friend Sub Populate()
                If myIsPopulated Then Return

                myIsPopulated = True

                Nodes.Clear()
                Dim accessor As New DetailTableAccessor(myTree.HierarchyReference, PrimaryKey)
                Nodes.AddRange( _
                    (From row As DataRow In accessor.FirstTable.Rows Select New RowNode( _
                                                                            myTree, _
                                                                            row("ID"), _
                                                                            myTree.HierarchyReference.Parent.RowDescriptionByEditView(row, myTree.HierarchyReference) _
                                                                           )).ToArray)
            End Sub
        End Class

        Public Const MaxSubnodesPerNode As Integer = 100

        Private myHierarchyReference As ReferenceField
        Public Sub New(ByVal hierarchyReference As ReferenceField)
            MyBase.New()
            If hierarchyReference Is Nothing Then
                Throw New ArgumentNullException("hierarchyReference")
            End If
            ' Only self-references are accepted: the field's master table must be the table that
            ' holds it, since parent and child nodes come from the same rows.
            If hierarchyReference.MasterTable IsNot hierarchyReference.Parent Then
                Throw New ArgumentException("hierarchyReference must reference its own parent table.")
            End If

            myHierarchyReference = hierarchyReference
        End Sub
        Public ReadOnly Property HierarchyReference() As ReferenceField
            Get
                Return myHierarchyReference
            End Get
        End Property
        ''' <summary>
        ''' Default property, so callers write tree(node); the placeholder node and Nothing are not
        ''' RowNodes and yield Guid.Empty.
        ''' </summary>
        Default Public ReadOnly Property NodePrimaryKey(ByVal node As TreeNode) As Guid
            Get
                Dim nodeAsRow As RowNode = TryCast(node, RowNode)
                If nodeAsRow Is Nothing Then Return Guid.Empty

                Return nodeAsRow.PrimaryKey
            End Get
        End Property
        Public ReadOnly Property SelectedPrimaryKey() As Guid
            Get
                Return NodePrimaryKey(SelectedNode)
            End Get
        End Property
        ''' <summary>
        ''' Walks up from the key, reading each row's hierarchy-reference column as the next key
        ''' until DBNull or a missing row, pushing rows on a stack; then pops from the top ancestor
        ''' down, matching IDs and populating each matched ancestor. Example: C's parent is B, B's
        ''' parent is A, A's reference is DBNull: the stack holds C, B, A; A is found among the
        ''' roots and populated, then B, and C is returned.
        ''' </summary>
        Public Function FindNode(ByVal primaryKey As Guid) As RowNode
            Dim parentAccessor As New TableAccessor(myHierarchyReference.Parent)

            Dim rowHierarchy As New Generic.Stack(Of DataRow)
            Dim currentPrimaryKey As Object = primaryKey
            Dim currentRow As DataRow
            Do While Not Convert.IsDBNull(currentPrimaryKey)
                currentRow = parentAccessor.FindRow(currentPrimaryKey)
                If currentRow Is Nothing Then Exit Do
                rowHierarchy.Push(currentRow)
                currentPrimaryKey = currentRow(myHierarchyReference.Name)
            Loop

            Dim currentCollection As TreeNodeCollection = Nodes
            Dim currentPK As Guid
            Do While rowHierarchy.Count > 0
                currentRow = rowHierarchy.Pop
                currentPK = currentRow("ID")
                For Each childNode As RowNode In currentCollection.OfType(Of RowNode)()
                    If childNode.PrimaryKey = currentPK Then
                        ' The last popped row is the target; earlier rows are ancestors whose
                        ' children must be loaded before they can be searched.
                        If rowHierarchy.Count = 0 Then
                            Return childNode
                        Else
                            childNode.Populate()
                            currentCollection = childNode.Nodes
                        End If
                        Exit For
                    End If
                Next
            Loop

            ' Reached when the key has no row or the target's ID is not found among the searched
            ' nodes.
            Return Nothing
        End Function
        ''' <summary>
        ''' Guid.Empty is passed as the master key for the top level; clearing discards every loaded
        ''' subtree and its expansion state.
        ''' </summary>
        Public Sub PopulateRoot()
            If IsDisposed Then Return

            Nodes.Clear()
            Dim accessor As New DetailTableAccessor(myHierarchyReference, Guid.Empty)
            Nodes.AddRange( _
                (From row As DataRow In accessor.FirstTable.Rows Select New RowNode( _
                                                                        Me, _
                                                                        row("ID"), _
                                                                        myHierarchyReference.Parent.RowDescriptionByEditView(row, myHierarchyReference) _
                                                                       )).ToArray)
        End Sub

        ''' <summary>
        ''' The top level is loaded on the first VisibleChanged event only; this flag belongs to the
        ''' tree and is separate from each RowNode's.
        ''' </summary>
        Private Sub RecursiveReferenceTreeView_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
            If Not myIsPopulated Then
                myIsPopulated = True
                PopulateRoot()
            End If
        End Sub
        ''' <summary>
        ''' Children load just before a node expands; placeholders never get children, so only
        ''' RowNodes reach this cast.
        ''' </summary>
        Private Sub RecursiveReferenceTreeView_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles Me.BeforeExpand
            Dim expandingNode As RowNode = CType(e.Node, RowNode)

            expandingNode.Populate()
        End Sub
        Private myIsPopulated As Boolean
    End Class
    ''' <summary>
    ''' DropDownList combo whose native list is replaced by a ToolStripDropDown hosting the tree;
    ''' Items holds at most one entry, the selected row's description, used as display text.
    ''' </summary>
    Friend Class RecursiveReferenceTreeComboBox
        Inherits ComboBox
        Implements IDataControl
#Region "TreeView Dropdown"
        Private myTreeViewHost As ToolStripControlHost
        Private myDropDown As ToolStripDropDown
        Private WithEvents myTreeView As RecursiveReferenceTreeView
        ''' <summary>
        ''' DBNull.Value means no row is selected.
        ''' </summary>
        Private myDatabaseValue As Object = DBNull.Value
        Private myText As String = String.Empty
#Region "Platform Invoke"
        ''' <summary>
        ''' Upper 16 bits of n, e.g. &amp;H00070012 gives 7.
        ''' </summary>
        Private Shared Function HiWord(ByVal n As Integer) As Integer
            Return (n >> 16) And &HFFFF
        End Function
#End Region
        Private myIsDropdownShown As Boolean
        ''' <summary>
        ''' Blanks the text, sizes the host from DropDownWidth and DropDownHeight and shows the
        ''' dropdown just under the combo. FindNode loads the current value's ancestors before the
        ''' selection is cleared. DroppedDown = False keeps the native list shut, and focus is
        ''' posted so it runs after the current message.
        ''' </summary>
        Private Sub ShowDropDown()
            HideText()
            If myTreeViewHost Is Nothing OrElse myDropDown Is Nothing Then Return

            myTreeViewHost.Width = DropDownWidth
            myTreeViewHost.Height = DropDownHeight

            myIsDropdownShown = True
            myDropDown.Show(Me, 0, Height)
            If Not Convert.IsDBNull(DatabaseValue) Then
                myTreeView.SelectedNode = myTreeView.FindNode(DatabaseValue)
            End If
            myTreeView.SelectedNode = Nothing
            DroppedDown = False

            myDropDown.BeginInvoke(New MethodInvoker(AddressOf myDropDown.Focus))
        End Sub
        ''' <summary>
        ''' BeginInvoke needs a window handle, hence the early return; DroppedDown is reset in a
        ''' posted callback after the current message is handled.
        ''' </summary>
        Private Sub HideDropDown()
            If myDropDown Is Nothing Then Return
            If Not Me.IsHandleCreated Then Return

            myDropDown.Hide()
            ShowText()
            Me.BeginInvoke(New MethodInvoker(AddressOf HideDropDownCallback))

            myIsDropdownShown = False
        End Sub
        Private Sub HideDropDownCallback()
            DroppedDown = False
        End Sub
        'determine if the dropdown is open before reopening it if the user clicks on the combobox button
        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
            ' For this message with high word 7 the tree dropdown is toggled and the message is
            ' not passed on, so the native list stays closed; every other message goes to the base
            ' combo.
            If m.Msg = &H2111 Then
                If HiWord(m.WParam.ToInt32) = 7 Then
                    If myIsDropdownShown Then
                        HideDropDown()
                        Return
                    End If

                    ShowDropDown()
                    Return
                End If
            End If

            MyBase.WndProc(m)
        End Sub
        ''' <summary>
        ''' The dropdown is never added to this control's Controls, so it is disposed here
        ''' explicitly.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso myDropDown IsNot Nothing Then
                myDropDown.Dispose()
                myDropDown = Nothing
            End If

            MyBase.Dispose(disposing)
        End Sub
        ''' <summary>
        ''' The text is hidden while the native list is open and restored when it closes.
        ''' </summary>
        Private Sub RecursiveReferenceTreeComboBox_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DropDown
            HideText()
        End Sub
        Private Sub RecursiveReferenceTreeComboBox_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DropDownClosed
            ShowText()
        End Sub
        Private Sub RecursiveReferenceTreeComboBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
            HideDropDown()
        End Sub
        ''' <summary>
        ''' A resize closes the dropdown and gives the tree the combo's width; ShowDropDown later
        ''' resets the host to DropDownWidth.
        ''' </summary>
        Private Sub RecursiveReferenceTreeComboBox_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
            If myTreeViewHost Is Nothing Then Return

            HideDropDown()
            myTreeViewHost.Control.Width = Width
        End Sub
        Private Sub myTreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles myTreeView.AfterSelect
            ' Only mouse clicks commit a value; keyboard moves just move the highlight until Enter
            ' is pressed.
            If e.Node IsNot Nothing AndAlso e.Action = TreeViewAction.ByMouse Then
                DatabaseValue = myTreeView(e.Node)
                HideDropDown()
            End If
        End Sub
        Private Sub myTreeView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles myTreeView.KeyDown
            ' Only plain Enter commits; Handled stops further processing of the key.
            If e.KeyCode = Keys.Return AndAlso (Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt) Then
                ' With no row selected (Guid.Empty), as right after ShowDropDown, the value stays.
                If myTreeView.SelectedPrimaryKey <> Guid.Empty Then DatabaseValue = myTreeView.SelectedPrimaryKey
                HideDropDown()
                e.Handled = True
            End If
        End Sub
        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Until this runs, tree, host and dropdown are Nothing and ShowDropDown and
        ''' ReloadReferenceData return early. The tree is 20 items tall before scaling, e.g. 320
        ''' pixels at an item height of 16.
        ''' </summary>
        Public Sub Init(ByVal hierarchyReference As ReferenceField)
            myTreeView = New RecursiveReferenceTreeView(hierarchyReference)
            myTreeView.BorderStyle = BorderStyle.None
            myTreeView.Width = Width
            myTreeView.Height = 20 * myTreeView.ItemHeight
            MiraRex.WinForms.StandardForms.VisualStyleForm.ScaleControlToScaleFactor(myTreeView)

            myTreeViewHost = New ToolStripControlHost(myTreeView)

            myDropDown = New ToolStripDropDown
            myDropDown.Items.Add(myTreeViewHost)

            MyBase.DropDownStyle = ComboBoxStyle.DropDownList
            MyBase.BackColor = SystemColors.Control


        End Sub
        Public ReadOnly Property TreeView() As TreeView
            Get
                Return TryCast(myTreeViewHost.Control, TreeView)
            End Get
        End Property
        Private Sub HideText()
            MyBase.SelectedIndex = -1
            MyBase.Items.Clear()
        End Sub
        ''' <summary>
        ''' Shows myText as the single item at index 0, reusing an existing item; an empty text
        ''' clears the list instead.
        ''' </summary>
        Private Sub ShowText()
            If String.IsNullOrEmpty(myText) Then
                MyBase.SelectedIndex = -1
                MyBase.Items.Clear()
            Else
                If Items.Count = 0 Then
                    Items.Add(myText)
                Else
                    Items(0) = myText
                End If
                MyBase.SelectedIndex = 0
            End If
        End Sub
        Private Sub ShowText(ByVal newText As String)
            myText = newText
            ShowText()
        End Sub
        ''' <summary>
        ''' With no tree yet or a DBNull value the display is empty; otherwise it is the parent
        ''' table's description of the row with that key.
        ''' </summary>
        Private Sub ShowDatabaseValueText()
            If myTreeView Is Nothing OrElse Convert.IsDBNull(DatabaseValue) Then
                ShowText(String.Empty)
            Else
                ShowText(myTreeView.HierarchyReference.Parent.RowDescription(DatabaseValue))
            End If
        End Sub
        Public Sub ReloadReferenceData()
            If myTreeView Is Nothing OrElse IsDisposed Then Return

            ShowDatabaseValueText()
            myTreeView.PopulateRoot()
        End Sub
#End Region

#Region "IDataControl"
        Public Event ContentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements IDataControl.ContentChanged
        Protected Sub OnContentChanged()
            RaiseEvent ContentChanged(Me, EventArgs.Empty)
        End Sub

        Public Property DatabaseValue() As Object Implements IDataControl.DatabaseValue
            Get
                Return myDatabaseValue
            End Get
            Set(ByVal value As Object)
                ' Only a differing value is stored, raises DatabaseValueChanged and refreshes the
                ' text; this check ends the echo between this combo and the outer control.
                If Not Field.AreValuesEqual(value, myDatabaseValue) Then
                    myDatabaseValue = value
                    OnDatabaseValueChanged()

                    ShowDatabaseValueText()
                End If
            End Set
        End Property
        Public Event DatabaseValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements IDataControl.DatabaseValueChanged
        Protected Sub OnDatabaseValueChanged()
            RaiseEvent DatabaseValueChanged(Me, EventArgs.Empty)
        End Sub

        Public Property Field() As Field Implements IDataControl.Field
        Public Property NoEdit() As Boolean Implements IDataControl.NoEdit
        Public Event NoEditChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements IDataControl.NoEditChanged
        Protected Sub OnNoEditChanged()
            RaiseEvent NoEditChanged(Me, EventArgs.Empty)
        End Sub
#End Region
    End Class
End Class
