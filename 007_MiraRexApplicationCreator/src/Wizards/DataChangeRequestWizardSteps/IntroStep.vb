' Serves as the first step of the data change request wizard. It builds a checkable tree of
' possible changes, starting from the parent wizard's table and primary key and recursing through
' detail references. Each existing row the user may update or delete becomes a node, with insert
' nodes and membership nodes beneath it. Every node is added only when
' DataChangeRequestWizard.SomeoneMaySelectAndDo allows the operation. Committing requires at least
' one checked node. The checked payloads then become an array that a StepManager walks one step at
' a time, ending with the wizard's finish step.
Option Explicit On
Option Strict On

Imports MiraRex.ApplicationCreator.Wizards.DataChangeRequestWizardSteps
Imports MiraRex.Utilities.Trees
Imports MiraRex.Utilities.Collections
Imports MiraRex.ApplicationCreator.TableTypes

Namespace Wizards.DataChangeRequestWizardSteps

    Public Class IntroStep
        Inherits CheckableStringTreeWizardStep

#Region "Constructor"

        Public Sub New()
            MyBase.New("Intro")
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' The parent must be a DataChangeRequestWizard, or the CType cast throws.
        ''' </summary>
        Private ReadOnly Property MainTable() As Table
            Get
                Return CType(MyBase.Parent, DataChangeRequestWizard).Table
            End Get
        End Property

        Private ReadOnly Property MainPrimaryKey() As Guid
            Get
                Return CType(MyBase.Parent, DataChangeRequestWizard).PrimaryKey
            End Get
        End Property
#End Region

#Region "Methods"

        ''' <summary>
        ''' Counts only non-system fields. For example, a MembershipTable with two non-system fields
        ''' returns True, but one with three returns False.
        ''' </summary>
        Public Shared Function IsStandardMembershipTable(ByVal table As Table) As Boolean
            If TypeOf table Is MembershipTable Then
                Return table.Fields.Where(Function(f) Not f.IsSystemField).Count = 2
            Else
                Return False
            End If
        End Function

        Private Sub AddExistingRowEntry(ByVal nodes As NodeCollection(Of TextBooleanPair), ByVal table As Table, ByVal primaryKey As Guid, ByVal parentReference As FieldTypes.ReferenceField, ByVal parentValue As Guid)
            ' An empty key means there is no existing row, so no node is added and no recursion
            ' happens.
            If primaryKey = Guid.Empty Then Return
            If Not (DataChangeRequestWizard.SomeoneMaySelectAndDo(table, Operations.UpdateFirstTable) OrElse DataChangeRequestWizard.SomeoneMaySelectAndDo(table, Operations.DeleteFromFirstTable)) Then Return

            ' Adds the node as an existing row (isNewRow False). It passes parentReference and
            ' parentValue through together, as RowPayload requires both or neither.
            Dim newNode As Node(Of TextBooleanPair) = nodes.Add(New Node(Of TextBooleanPair)(New RowPayload(table, primaryKey, table.FriendlyName & " ändern oder löschen: " & table.RowDescription(primaryKey, parentReference), False, parentReference, parentValue)))
            Dim detailReferences As FieldTypes.ReferenceField() = table.FindDetailReferences(False, True)

            For Each detailReference As FieldTypes.ReferenceField In detailReferences
                ' Detail tables without a master form or a detail view get no entries at all.
                If detailReference.Parent.MasterForm Is Nothing OrElse detailReference.DetailView Is Nothing Then Continue For
                ' Treated as a membership entry only when all of these hold: the table is a
                ' standard membership table, insert, update and delete are allowed, and the other
                ' side's master table does not expect many rows. MembershipTableStep lists every
                ' row of that other table.
                If IsStandardMembershipTable(detailReference.Parent) AndAlso DataChangeRequestWizard.SomeoneMaySelectAndDo(detailReference.Parent, Operations.InsertIntoFirstTable Or Operations.UpdateFirstTable Or Operations.DeleteFromFirstTable) AndAlso Not CType(detailReference.Parent, MembershipTable).ReferenceFieldOfOtherTable(detailReference.MasterTable).MasterTable.ManyRowsExpected Then
                    newNode.Nodes.Add(New Node(Of TextBooleanPair)(New MembershipTablePayload(detailReference, primaryKey)))
                Else
                    If DataChangeRequestWizard.SomeoneMaySelectAndDo(detailReference.Parent, Operations.UpdateFirstTable) OrElse DataChangeRequestWizard.SomeoneMaySelectAndDo(detailReference.Parent, Operations.DeleteFromFirstTable) Then
                        ' Each detail row becomes its own child node, and the recursion reaches
                        ' that row's details too. The current primaryKey becomes the child's
                        ' parentValue.
                        For Each detailPrimaryKey As Guid In detailReference.Parent.FindPrimaryKeys(detailReference, primaryKey, 1000, True)
                            AddExistingRowEntry(newNode.Nodes, detailReference.Parent, detailPrimaryKey, detailReference, primaryKey)
                        Next
                    End If
                    ' An insert entry is offered under every non-membership detail reference, even
                    ' when no detail rows exist yet.
                    AddInsertEntry(newNode.Nodes, detailReference.Parent, detailReference, primaryKey)
                End If
            Next
        End Sub

        Private Sub AddInsertEntry(ByVal nodes As NodeCollection(Of TextBooleanPair), ByVal table As Table, ByVal parentReference As FieldTypes.ReferenceField, ByVal parentValue As Guid)
            If Not DataChangeRequestWizard.SomeoneMaySelectAndDo(table, Operations.InsertIntoFirstTable) Then Return
            Dim tableName As String

            If parentReference Is Nothing Then
                tableName = table.FriendlyName
            Else
                tableName = DataChangeRequestWizard.GetReferenceText(parentReference)
            End If

            ' A new row gets a fresh key at once, because RowPayload rejects Guid.Empty as an id.
            nodes.Add(New Node(Of TextBooleanPair)(New RowPayload(table, Guid.NewGuid(), tableName & " hinzufügen", True, parentReference, parentValue)))
        End Sub

#End Region

#Region "CheckableStringTreeWizardStep Overrides"

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()
            Me.FriendlyName = "Willkommen"
            Me.Description = "Mit diesem Assistenten können Sie einen Änderungsvorschlag für '" & MainTable.FriendlyName & "' einreichen. Bitte wählen Sie diejenigen Datensätze, die Sie ändern oder löschen mochten, und markieren Sie, wo Sie neue Datensätze anlegen möchten:"
            ' The root call passes Nothing and Guid.Empty together, which satisfies the payload's
            ' both-or-neither rule.
            AddExistingRowEntry(Me.Data.Nodes, MainTable, MainPrimaryKey, Nothing, Guid.Empty)
            AddInsertEntry(Me.Data.Nodes, MainTable, Nothing, Guid.Empty)
            ' Forward is enabled only if some node was added. With an empty tree, CanGoForward
            ' keeps whatever the base class set.
            If Me.Data.Nodes.Count > 0 Then Me.CanGoForward = True
        End Sub

        Public Overrides Function CommitStep() As Boolean
            If MyBase.CommitStep() Then
                ' Counts the checked nodes anywhere in the tree; at least one is needed to leave
                ' this step.
                If Me.Data.GetElements(Function(node As Node(Of TextBooleanPair)) node.Payload.Checked).Select(Function(node As Node(Of TextBooleanPair)) node).Count > 0 Then
                    Return True
                End If
                Me.DisplayErrorMessage("Sie müssen bitte mindestens eine Änderung wählen.")
            End If

            Return False
        End Function

        Public Overrides Function GetNextStep() As WizardStepBase
            Dim nodes As UniqueReferenceItemsCollection(Of Node(Of TextBooleanPair)) = Me.Data.GetElements(Function(node As Node(Of TextBooleanPair)) node.Payload.Checked)
            ' The order of GetElements sets the order of the later steps. CommitStep has made sure
            ' the array is not empty.
            Dim resultItems As TablePayloadBase() = nodes.Select(Function(node As Node(Of TextBooleanPair)) CType(node.Payload, TablePayloadBase)).ToArray()
            ' The first payload builds its step with a manager at index 0. The lambda defers
            ' creating the finish step until the last payload's step asks for its successor.
            Return resultItems(0).CreateWizardStep(New StepManager(Me.Parent, resultItems, New StepCreator(Function() CType(Me.Parent, DataChangeRequestWizard).CreateFinishStep())))
        End Function

#End Region

    End Class

End Namespace
