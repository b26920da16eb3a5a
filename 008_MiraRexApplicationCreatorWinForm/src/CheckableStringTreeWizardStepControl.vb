' Shows a wizard step's tree of text/checked pairs as a checkable TreeView and keeps the two in
' sync. Setting WizardStep builds one tree node per data node, recursively, and counts them; that
' count feeds the "n von m" label. Each tree node listens to its payload's CheckedChanged, so data
' changes reach the tree, while user clicks or keys in the tree are written back to the payload.
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.Utilities.Trees
Imports MiraRex.WinForms.StandardForms

Public Class CheckableStringTreeWizardStepControl

    Inherits WizardStepControlWithShortcutGeneratorBase

    ''' <summary>
    ''' Tree node bound to one payload; disposing it detaches the event subscription made in the
    ''' constructor.
    ''' </summary>
    Private Class PayloadTreeNode

        Inherits TreeNode

        Implements IDisposable

        Friend Sub New(payload As TextBooleanPair)

            MyBase.New()

            If payload Is Nothing Then

                Throw New ArgumentNullException(NameOf(payload))

            End If

            Text = payload.Text
            Checked = payload.Checked
            Me.Payload = payload

            AddHandler payload.CheckedChanged, AddressOf PayloadCheckedChangedHandler

        End Sub

        Private Sub PayloadCheckedChangedHandler(sender As Object, e As EventArgs)

            Checked = Payload.Checked

        End Sub

        Public Property Payload As TextBooleanPair

#Region "IDisposable Support"

        Private disposedValue As Boolean ' So as to detect redundant calls.

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)

            If Not Me.disposedValue Then

                If disposing Then

                    ' Without this removal, the payload would keep the node alive and keep
                    ' updating it.
                    RemoveHandler Payload.CheckedChanged, AddressOf PayloadCheckedChangedHandler

                End If

            End If

            Me.disposedValue = True

        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose

            ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) above.

            Dispose(True)

        End Sub

#End Region

    End Class

    Private myWizardStep As CheckableStringTreeWizardStep

    Private myDataCount As Integer

    Public Sub New()

        MyBase.New()

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Depth-first, so children follow their parent; count grows by one per node at every depth.
    ''' </summary>
    Private Sub FillNodes(dataNodes As NodeCollection(Of TextBooleanPair),
                          treeNodes As TreeNodeCollection,
                          ByRef count As Integer)

        Dim ptn As PayloadTreeNode

        For Each node As Node(Of TextBooleanPair) In dataNodes

            ptn = New PayloadTreeNode(node.Payload)
            treeNodes.Add(ptn)
            count += 1

            FillNodes(node.Nodes, ptn.Nodes, count)

        Next

    End Sub

    Private Sub CountRowsSelected()

        ' Checked count comes from the step's data, not the tree, so it matches what the wizard
        ' will use.
        CCheckedCount.Text = $"{myWizardStep.GetCheckedNodes.Count:N0} von {myDataCount:N0} Elementen gewählt"

    End Sub

    Public Overrides Property WizardStep As WizardStepBase
        Get

            Return myWizardStep

        End Get
        Set(value As WizardStepBase)

            Dim datapointCount As Integer

            myWizardStep = CType(value, CheckableStringTreeWizardStep)

            If myWizardStep IsNot Nothing Then

                If myWizardStep.Description.Length = 0 Then

                    CtlDescription.Visible = False

                Else

                    CtlDescription.Text = myWizardStep.Description

                End If

                FillNodes(myWizardStep.Data.Nodes, CtlTree.Nodes, datapointCount)

                ' Counts nested nodes too: 19 nodes in total are all expanded, while 20 stay
                ' collapsed.
                If datapointCount < 20 Then

                    CtlTree.ExpandAll()

                End If

                myDataCount = datapointCount

                VisualStyleForm.ScaleControlToScaleFactor(Me)

            End If

        End Set
    End Property

    Private Sub CtlTree_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles CtlTree.AfterCheck

        ' Programmatic changes from PayloadCheckedChangedHandler arrive with another action and
        ' are not written back, which keeps the sync from looping.
        If e.Action = TreeViewAction.ByKeyboard _
            Or e.Action = TreeViewAction.ByMouse Then

            CType(e.Node, PayloadTreeNode).Payload.Checked = e.Node.Checked

        End If

        ' Runs for every check change, including those mirrored from the payload.
        CountRowsSelected()

    End Sub

    Private Sub CtlTree_KeyDown(sender As Object, e As KeyEventArgs) Handles CtlTree.KeyDown

        ' Enter would otherwise be taken by the tree, so it is forwarded to the form's accept
        ' button.
        If e.KeyCode = Keys.Enter Then

            Dim parentForm As Form = FindForm()

            If parentForm IsNot Nothing Then

                Dim acceptButton As IButtonControl = parentForm.AcceptButton

                If acceptButton IsNot Nothing Then

                    e.SuppressKeyPress = True

                    acceptButton.PerformClick()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Sets the label's initial text before any check change has happened.
    ''' </summary>
    Public Overrides Sub CompleteInitialization()

        CountRowsSelected()

    End Sub

End Class
