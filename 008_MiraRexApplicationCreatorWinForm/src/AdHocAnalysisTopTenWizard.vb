' Runs a one-step wizard in which the user chooses whether a query returns all rows, the first N
' rows or the first N percent of rows, and sets N. The outer wizard wraps a single inner step that
' is seeded from the query's current settings. Its TopClause and TopClauseNumber properties read
' the step's field values back for the caller. The step enables the number field only when a limit
' is chosen, and it caps percentages at 100. DoWork does nothing, so the query object is not
' changed here.
#Region "Option Statements"

Option Strict On
Option Explicit On

#End Region

#Region "Imports statements"

Imports MiraRex.ApplicationCreator.AdHocAnalysis
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.ApplicationCreator.WinForms.Hints
Imports MiraRex.Utilities

#End Region

Friend Class AdHocAnalysisTopTenWizard
  Inherits WizardBase


#Region "Constructors"

  Friend Sub New(ByVal query As QueryDefinition)
    MyBase.New(New TopTenStep(query))
  End Sub

#End Region

#Region "Public Properties"

  Public Overrides ReadOnly Property Title() As String
    Get
      Return "Top Ten"
    End Get
  End Property

  Public ReadOnly Property TopClause() As TopClauseStyle
    Get
      Return GetFirstStep(Of TopTenStep)().TopClause
    End Get
  End Property

  Public ReadOnly Property TopClauseNumber() As Integer
    Get
      Return GetFirstStep(Of TopTenStep)().TopClauseNumber
    End Get
  End Property

#End Region

#Region "Protected Implementation"

  Protected Overrides Sub DoWork()

  End Sub

#End Region

#Region "Inner Classes"

  Private Class TopTenStep
    Inherits FieldValuePairWizardStep

    Private myQuery As QueryDefinition
    Private myTopClauseField As EnumerationField
    Private myTopClauseNumberField As IntegerField

#Region "Constructors"

    Friend Sub New(ByVal query As QueryDefinition)
      MyBase.New("TopTen")

      If query Is Nothing Then
        Throw New ArgumentNullException("query")
      End If
      myQuery = query
    End Sub

#End Region

#Region "Public Implementation"

    Public Overrides Sub InitializeStep()
      MyBase.InitializeStep()

      Me.FriendlyName = "Top Ten"
      Me.Description = "Bitte wählen Sie, ob Sie alle, nur eine bestimmte Anzahl von Datensätzen oder nur einen bestimmten Prozentsatz aller verfügbaren Datensätze ausgeben möchten:"

      myTopClauseField = New EnumerationField("TopClause", False)
      myTopClauseField.FriendlyName = "Ausgeben"
      With myTopClauseField.Entries
        .Add("AllRows", "Alle Datensätze")
        .Add("TopNRows", "Nur die ersten N Datensätze")
        .Add("TopNPercent", "Nur die ersten N % aller Datensätze")
      End With
      CType(myTopClauseField, Field).Hints.Add(New EnumerationFieldLayoutHint(EnumerationFieldLayoutHint.LayoutStyle.RadioButtonsVertical))
      ' The radio choice starts at the query's current top clause style.
      Data.Add(myTopClauseField, myQuery.TopClause)

      ' Only the general range of 1 to Integer.MaxValue is set here; the 100 cap for percentages
      ' is enforced separately by the change handler and CommitStep.
      myTopClauseNumberField = New IntegerField("TopClauseNumber", False, 1, Integer.MaxValue)
      myTopClauseNumberField.FriendlyName = "Anzahl"
      ' With AllRows the number starts at 10, so switching to a limit offers that default instead
      ' of the query's stored number.
      If myQuery.TopClause = TopClauseStyle.AllRows Then
        Data.Add(myTopClauseNumberField, 10)
      Else
        Data.Add(myTopClauseNumberField, myQuery.TopClauseNumber)
      End If

      ' This is the only step, so the user can finish from it.
      CanFinish = True

    End Sub

    Public Overrides Sub CompleteEnteringStep()
      MyBase.CompleteEnteringStep()
      ' The enabled state depends on the seeded TopClause, so it is applied on entry as well as on
      ' each change.
      EnableTopClauseNumberField()
    End Sub

    Public ReadOnly Property TopClause() As TopClauseStyle
      Get
        Return CType(Data(myTopClauseField).IntegerValue, TopClauseStyle)
      End Get
    End Property

    Public ReadOnly Property TopClauseNumber() As Integer
      Get
        Return Data(myTopClauseNumberField).IntegerValue
      End Get
    End Property

    Public Overrides Function CommitStep() As Boolean
      ' Returns False when the base commit fails or when the percentage is too large. For example,
      ' TopNPercent with 150 shows the error and keeps the step open.
      If MyBase.CommitStep Then
        If TopClause = TopClauseStyle.TopNPercent AndAlso _
                    TopClauseNumber > 100 Then
          DisplayErrorMessage("Als Prozentangabe sind nur Werte zwischen 1 und 100 möglich.")
        Else
          Return True
        End If

      End If
      Return False
    End Function

#End Region

#Region "Private Implementation"

    Private Sub TopTenStep_PairValueChanged(ByVal sender As Object, ByVal e As FieldValuePairCollection.PairValueChangedEventArgs) Handles MyBase.PairValueChanged
      If e.Pair.Field Is myTopClauseField Then
        EnableTopClauseNumberField()
        ' Switching from TopNRows with 500 to TopNPercent clamps the value to 100, so the step can
        ' still commit.
        If TopClause = TopClauseStyle.TopNPercent AndAlso
          TopClauseNumber > 100 Then
          Data(myTopClauseNumberField).Value = 100
        End If
      End If
    End Sub

    Private Sub EnableTopClauseNumberField()
      ' The number field is disabled only while AllRows is selected.
      UIEnableField(myTopClauseNumberField, TopClause <> TopClauseStyle.AllRows)
    End Sub

#End Region

  End Class

#End Region

End Class
