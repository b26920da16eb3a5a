' Lets the user pick which detail tables are duplicated along with a row, and then runs the
' duplication. TableTreeStep calls Parse on the duplicator and turns its nested
' Enter/LeaveTableParsing events into a tree of check boxes. Check rules keep the tree consistent
' with that choice. DuplicationStep later reads that tree through GetFirstStep and walks it in
' step with the duplicator's Enter/LeaveTableDuplicating events. At each table it sets e.Allow
' from the node's check box. Both steps share one RowDuplicator, so the tree must be filled by
' Parse before DuplicationStep starts.
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.Utilities.Collections
Imports MiraRex.Utilities.Trees

Namespace RowDuplicatorWizardSteps

  ''' <summary>
  ''' Dieser Schritt ermöglicht das Wählen, bis einschließlich zu welchen
  ''' Unterdateien dupliziert werden soll.
  ''' </summary>
  Public Class TableTreeStep
    Inherits CheckableStringTreeWizardStep

    Private WithEvents myDuplicator As RowDuplicator

    ''' <summary>
    ''' Dieser Konstruktor darf nur vom vorigen Schritt angefordert werden.
    ''' </summary>
    Friend Sub New(ByVal duplicator As RowDuplicator)
      MyBase.New("TableTree")

      If duplicator Is Nothing Then
        Throw New ArgumentNullException("duplicator")
      End If

      myDuplicator = duplicator
    End Sub

    ''' <summary>
    ''' Bereitet diesen Schritt vor.
    ''' </summary>
    Public Overrides Sub InitializeStep()
      MyBase.InitializeStep()

      FriendlyName = "Dateien wählen"
      Description =
          "Bitte wählen Sie, bis einschließlich zu welchen Unterdateien " &
          "dupliziert werden soll:"

      ' Parse raises the parsing events handled below, and those handlers build Data.
      myDuplicator.Parse()

      CanGoForward = True
    End Sub

    ''' <summary>
    ''' Nimmt den Baum, in Abhängigkeit davon, was der Duplicator findet,
    ''' entgegen.
    ''' </summary>
    Private Sub myDuplicator_EnterTableParsing(
        sender As Object, e As RowDuplicator.EnterTableEventArgs) _
        Handles myDuplicator.EnterTableParsing
      ' Each Enter adds a node under the current node and each Leave moves back to its parent, so
      ' event nesting becomes tree depth. For example, Enter A, Enter B, Leave B, Enter C gives A
      ' with the children B and C.
      Dim node As New Node(Of TextBooleanPair)

      ' The root table has no DetailReference and is labelled by its table. Detail tables are
      ' labelled by the reference that leads to them.
      If e.DetailReference Is Nothing Then
        node.Payload = New TableBooleanPair(e.Table, node)
      Else
        node.Payload = New TableBooleanPair(e.DetailReference, node)
      End If

      AddHandler node.Payload.CheckedChanged, AddressOf CheckedChangedHandler

      If myLastNode Is Nothing Then
        Data.Nodes.Add(node)
      Else
        myLastNode.Nodes.Add(node)
        ' The parent link lets LeaveTableParsing and CheckedChangedHandler climb back up. Root
        ' nodes get no parent, so leaving the root resets myLastNode to Nothing.
        node.Parent = myLastNode
      End If

      myLastNode = node
    End Sub

    Private myLastNode As Node(Of TextBooleanPair)
    Private Sub myDuplicator_LeaveTableParsing(
        sender As Object, e As RowDuplicator.LeaveTableEventArgs) _
        Handles myDuplicator.LeaveTableParsing
      myLastNode = myLastNode.Parent
    End Sub

    ''' <summary>
    ''' Überspringt diesen Schritt, wenn es keine Unterdateien gibt.
    ''' </summary>
    Public Overrides Sub CompleteEnteringStep()
      MyBase.CompleteEnteringStep()

      'Wenn nur eine node ohne subnode, soll nicht angeboten werden, was es nicht
      'geben kann.
      If Data.Nodes.Count = 1 AndAlso Data.Nodes(0).Nodes.Count = 0 Then
        Parent.GoForward()
      End If
    End Sub

    Private Sub MarkNodes(ByVal nodes As NodeCollection(Of TextBooleanPair),
                          ByVal check As Boolean)
      For Each node As Node(Of TextBooleanPair) In nodes
        node.Payload.Checked = check
        MarkNodes(node.Nodes, check)
      Next
    End Sub

    Private Sub CheckedChangedHandler(
        sender As Object, e As EventArgs)
      ' Checking a node checks its parent, whose own handler checks the next parent, up to the
      ' root. Unchecking clears the direct children, and their handlers carry this further down.
      ' The root is then forced back to checked, so unchecking the root clears its children but
      ' leaves the root itself checked.
      Dim pair As TableBooleanPair = DirectCast(sender, TableBooleanPair)

      If pair.Checked Then
        Dim parent As Node(Of TextBooleanPair) = pair.Node.Parent

        If parent IsNot Nothing Then
          parent.Payload.Checked = True
        End If
      Else
        For Each n As Node(Of TextBooleanPair) In pair.Node.Nodes
          n.Payload.Checked = False
        Next
        Data.Nodes(0).Payload.Checked = True
      End If
    End Sub

    ''' <summary>
    ''' Walks the tree depth-first, parent before children, and returns each payload the filter
    ''' accepts.
    ''' </summary>
    Public Function FindNodes(
        ByVal filter As Predicate(Of TableBooleanPair)) As _
        TableBooleanPair()
      Dim result As New List(Of TableBooleanPair)

      CollectNodes(result, filter, Data.Nodes)

      Return result.ToArray()
    End Function

    Public Function FindNodes() As _
        TableBooleanPair()
      Return FindNodes(Function(payload As TableBooleanPair) True)
    End Function

    Public Function FindNodes(ByVal table As Table) As _
        TableBooleanPair()
      ' The match is by object identity. A table reached through several references therefore
      ' yields several entries.
      Return FindNodes(Function(payload As TableBooleanPair) payload.Table Is table)
    End Function

    Private Sub CollectNodes(ByVal result As List(Of TableBooleanPair),
                             ByVal filter As Predicate(Of TableBooleanPair),
                             ByVal nodes As NodeCollection(Of TextBooleanPair))
      For Each node As Node(Of TextBooleanPair) In nodes
        ' The cast relies on every payload being a TableBooleanPair, as the parse handler creates
        ' them.
        Dim payload As TableBooleanPair = DirectCast(node.Payload, TableBooleanPair)

        If filter(payload) Then
          result.Add(payload)
        End If

        CollectNodes(result, filter, node.Nodes)
      Next
    End Sub

    Public Overrides Function CommitStep() As Boolean
      ' Returning False keeps the user on this step: when the base commit fails, when the root is
      ' unchecked, or when the warning question is declined.
      If MyBase.CommitStep Then
        If Not Data.Nodes(0).Payload.Checked Then
          DisplayErrorMessage(
            "Die erste Datei muss zum Duplizieren ausgewählt sein.")
        Else
          Return QueryWarningMessage("Möchten Sie den Datensatz nun so duplizieren?")
        End If
      End If

      Return False
    End Function

    Public Overrides Function GetNextStep() As WizardStepBase
      ' The same duplicator goes on, so DuplicationStep works with the parse result and the event
      ' order seen here.
      Return New DuplicationStep(myDuplicator)
    End Function

  End Class

  Public Class DuplicationStep
    Inherits LogWorkWizardStepBase

    Private WithEvents myDuplicator As RowDuplicator

    ''' <summary>
    ''' Dieser Konstruktor darf nur vom vorigen Schritt angefordert werden.
    ''' </summary>
    Friend Sub New(ByVal duplicator As RowDuplicator)
      MyBase.New("Duplication", False)

      If duplicator Is Nothing Then
        Throw New ArgumentNullException("duplicator")
      End If

      myDuplicator = duplicator
    End Sub

    ''' <summary>
    ''' Bereitet diesen Schritt vor.
    ''' </summary>
    Public Overrides Sub InitializeStep()
      MyBase.InitializeStep()

      FriendlyName = "Duplizierung"
      Description = "Bitte warten Sie, bis die Duplizierung abgeschlossen ist."

      ' Resetting myLastNode makes the first EnterTableDuplicating start again at the root of the
      ' tree built by TableTreeStep.
      myTree = Parent.GetFirstStep(Of TableTreeStep)().Data
      myLastNode = Nothing

      ' The duplicator gets its field values from the resolver built by the KeyFieldsStep.
      myDuplicator.FieldValueResolver =
        Parent.GetFirstStep(Of KeyFieldsStep)().GetFieldResolver()
      CanAbort = True
    End Sub


    Private myTree As Tree(Of TextBooleanPair)

    Protected Overrides Function DoWorkInBackgroundThread() _
        As LogWorkWizardStepResult
      Try
        ' Two actions are opened on success: this one and the summary below, which is why
        ' LogActionFinished is called twice. After an abort only this outer action is closed.
        LogActionStartedFromBackgroundThread("Duplizierung läuft")

        myDuplicator.DuplicateRow()

        If IsAbortRequested Then
          LogMessageFromBackgroundThread("Abbruch durch Benutzer")
        Else
          ' For example, a count of 3 logs "3 wurden dupliziert:", followed by one line per table
          ' with that table's count.
          If myDuplicator.RowsDuplicated = 1 Then
            LogActionStartedFromBackgroundThread("1 Datensatz wurde dupliziert:")
          Else
            LogActionStartedFromBackgroundThread(
              "{0:N0} wurden dupliziert:", myDuplicator.RowsDuplicated)
          End If

          For Each dup As Tuple(Of Table, Integer) In
              myDuplicator.GetRowsDuplicatedByTable()
            LogMessageFromBackgroundThread(
              "{0}: {1:N0}", dup.Item1.FriendlyName, dup.Item2)
          Next

          LogActionFinishedFromBackgroundThread()
        End If

        LogActionFinishedFromBackgroundThread()
      Catch ex As Exception
        ' Any exception from the duplicator becomes a failed step result carrying that exception,
        ' not a crash of the background thread.
        Return New LogWorkWizardStepResult(ex)
      End Try

      Return New LogWorkWizardStepResult(Not IsAbortRequested)
    End Function

    Private myLastNode As Node(Of TextBooleanPair)
    Private Sub myDuplicator_EnterTableDuplicating(
        sender As Object, e As RowDuplicator.EnterTableEventArgs) _
        Handles myDuplicator.EnterTableDuplicating
      ' The first table entered maps to the root. Each later one is the child of the current node
      ' whose table and reference both match the event, which mirrors the parse order.
      If myLastNode Is Nothing Then
        myLastNode = myTree.Nodes(0)
      Else
        For Each node As Node(Of TextBooleanPair) In myLastNode.Nodes
          Dim payload As TableBooleanPair = DirectCast(node.Payload, TableBooleanPair)

          If payload.Table Is e.Table AndAlso
              payload.Reference Is e.DetailReference Then
            myLastNode = node
            Exit For
          End If
        Next
      End If

      ' e.Allow carries the user's check box for this table into the duplicator.
      e.Allow = myLastNode.Payload.Checked
    End Sub

    Private Sub myDuplicator_LeaveTableDuplicating(
        sender As Object, e As RowDuplicator.LeaveTableEventArgs) _
        Handles myDuplicator.LeaveTableDuplicating
      myLastNode = myLastNode.Parent
    End Sub

    ''' <summary>
    ''' Called from the duplicator's counter events during the background run, hence the
    ''' FromBackgroundThread status call, which shows both counts.
    ''' </summary>
    Private Sub DisplayProgress()
      DisplayStatusMessageFromBackgroundThread(
        "{0:N0} Datensätze zu duplizieren, {1:N0} sind dupliziert",
        myDuplicator.RowsToDuplicate, myDuplicator.RowsDuplicated)
    End Sub

    Private Sub myDuplicator_RowsDuplicatedChanged(
        sender As Object, e As EventArgs) _
        Handles myDuplicator.RowsDuplicatedChanged
      DisplayProgress()
    End Sub

    Private Sub myDuplicator_RowsToDuplicateChanged(
    sender As Object, e As EventArgs) _
    Handles myDuplicator.RowsToDuplicateChanged
      DisplayProgress()
    End Sub

    Public Overrides Function GetAbortQueryMessage() As String
      Return "Soll die Duplizierung abgebrochen werden?"
    End Function

    Private Sub DuplicationStep_IsAbortRequestedChanged(
        sender As Object, e As EventArgs) _
        Handles Me.IsAbortRequestedChanged
      ' A user abort is passed on to the duplicator only while it is still busy.
      If IsAbortRequested AndAlso myDuplicator.IsBusy Then
        myDuplicator.Abort()
      End If
    End Sub

    Public ReadOnly Property TargetPrimaryKey As Guid
      Get
        ' Assigning to the property name sets the Get's return value.
        TargetPrimaryKey = myDuplicator.TargetPrimaryKey
      End Get
    End Property

    Protected Overrides Sub PostProcessResult()
      MyBase.PostProcessResult()

      ' A successful run finishes the wizard at once, with no further user action.
      If Result.Succeeded Then
        Parent.Finish()
      End If
    End Sub

  End Class

End Namespace
