Imports MiraRex.Utilities.Trees

Imports MiraRex.Utilities
Imports MiraRex.Utilities.Collections

Namespace Wizards

  ''' <summary>
  '''   A collection of <see cref="TextBooleanPair" /> objects that are organized in a tree.
  '''   Each constains a simple value (text) and an associated boolean value (checkbox).
  '''   To distinguesh them from normal input strings, they have a different font color.
  ''' </summary>

  Public Class CheckableStringTreeWizardStep
    Inherits DataWizardStepBase(Of Tree(Of TextBooleanPair))

#Region "Constructor"

#Region "CheckableStringTreeWizardStep"

    ''' <summary>
    '''   Creates a new instance of the <see cref="CheckableStringTreeWizardStep" /> class.
    ''' </summary>
    ''' <param name="name">
    '''   The name of the wizard step.
    ''' </param>
    Public Sub New(name As String)
      MyBase.New(name)
      ' The tree starts empty, so the checked count is 0. A positive MinimalCount blocks
      ' CommitStep until nodes are checked.
      Data = New Tree(Of TextBooleanPair)
    End Sub

#End Region

#End Region

#Region "Properties"

#Region "MinimalCount"

    ''' <summary>
    ''' A default of 0 means no minimum. The setter does not compare against MaximalCount.
    ''' </summary>
    Private myMinimalCount As Integer = 0

    ''' <summary>
    '''   The minimum number of <see cref="TextBooleanPair.Checked" /> theoretical nodes in a
    '''   <see cref="Tree(Of TextBooleanPair)"/> that are checked.
    ''' </summary>
    ''' <value>
    '''   The minimum number of checked <see cref="Node(Of TextBooleanPair)" /> in a
    '''   <see cref="Tree(Of TextBooleanPair)" /> (default value is <c>0</c>).
    ''' </value>
    ''' <returns>
    '''   The minimum number of checked <see cref="Node(Of TextBooleanPair)" /> in a
    '''   <see cref="Tree(Of TextBooleanPair)" /> (default value is <c>0</c>).
    ''' </returns>
    Public Property MinimalCount As Integer
      Get
        Return myMinimalCount
      End Get
      Set(ByVal value As Integer)
        If (value < 0) Then
          Throw New PropertyOutOfRangeException("MinimalCount must not be negative.", "MinimalCount")
        End If
        myMinimalCount = value
      End Set
    End Property

#End Region

#Region "MaximalCount"

    ''' <summary>
    ''' Int32.MaxValue means no upper limit. If MinimalCount is set above this, every count fails in
    ''' CommitStep.
    ''' </summary>
    Private myMaximalCount As Integer = Int32.MaxValue

    ''' <summary>
    '''   The maximum number of <see cref="TextBooleanPair.Checked" /> theoretical nodes in a
    '''   <see cref="Tree(Of TextBooleanPair)" /> that are checked.
    ''' </summary>
    ''' <value>
    '''   The maximum number of checked <see cref="Node(Of TextBooleanPair)" /> in a
    '''   <see cref="Tree(Of TextBooleanPair)" /> (default value is <see cref="Int32.MaxValue" />).
    ''' </value>
    ''' <returns>
    '''   The maximum number of checked <see cref="Node(Of TextBooleanPair)" /> in a
    '''   <see cref="Tree(Of TextBooleanPair)" /> (default value is <see cref="Int32.MaxValue" />).
    ''' </returns>
    Public Property MaximalCount As Integer
      Get
        Return myMaximalCount
      End Get
      Set(ByVal value As Integer)
        If (value < 0) Then
          Throw New PropertyOutOfRangeException("MaximalCount must not be negative.", "MaximalCount")
        End If
        myMaximalCount = value
      End Set
    End Property

#End Region

#End Region

#Region "Methods"

#Region "GetCheckedNodes"

    ''' <summary>
    '''   Gets the nodes that are checked.
    ''' </summary>
    ''' <returns>The nodes that are checked.</returns>
    <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures")>
    Public Function GetCheckedNodes() As UniqueReferenceItemsCollection(Of Node(Of TextBooleanPair))
      ' The predicate reads node.Payload.Checked, so every node visited needs a non-null payload.
      Return Data.GetElements(Function(node As Node(Of TextBooleanPair)) node.Payload.Checked)
    End Function
#End Region

#Region "CommitStep"

    ''' <summary>
    '''   Prepares the manager after the step has been left and before any other step is entered.
    ''' </summary>
    ''' <returns>
    '''   <c>True</c>, if the wizard may continue, otherwise <c>False</c>.
    ''' </returns>
    Public Overrides Function CommitStep() As Boolean
      ' If the base step fails, False is returned without counting nodes.
      If (MyBase.CommitStep()) Then
        Dim checkedCount As Integer = GetCheckedNodes.Count
        ' With equal bounds, any miss gets the "genau" (exactly) message. For example, min = max =
        ' 1 with 0 or 2 checked nodes gives "genau einen Eintrag".
        If (MinimalCount = MaximalCount) AndAlso ((checkedCount < MinimalCount) OrElse (checkedCount > MaximalCount)) Then
          If (MinimalCount = 1) Then
            DisplayErrorMessage("Sie müssen bitte genau einen Eintrag wählen.")
          Else
            DisplayErrorMessage("Sie müssen bitte genau {0:N0} Einträge wählen.", MinimalCount)
          End If
        ElseIf (checkedCount < MinimalCount) Then
          If (MinimalCount = 1) Then
            DisplayErrorMessage("Sie müssen bitte mindestens einen Eintrag wählen.")
          Else
            DisplayErrorMessage("Sie müssen bitte mindestens {0:N0} Einträge wählen.", MinimalCount)
          End If
        ElseIf (checkedCount > MaximalCount) Then
          If (MaximalCount = 1) Then
            DisplayErrorMessage("Sie können höchstens einen Eintrag wählen.")
          Else
            DisplayErrorMessage("Sie können höchstens {0:N0} Einträge wählen.", MaximalCount)
          End If
        Else
          ' This is the only path that returns True.
          Return True
        End If
      End If
      Return False
    End Function

#End Region

#End Region

  End Class

End Namespace
