' Combines several find-view supplements under one logical operator. Each child turns the same
' entered value and parameter name into its own criteria, and the results that are not Nothing are
' gathered into a new TCriteria instance. The composite borrows its template from the first child.
' Check requires the children to share that template's data type and the composite's name.
Option Explicit On 
Option Strict On

Imports MiraRex.ApplicationCreator.SearchCriteriaTypes
Imports MiraRex.Utilities.Collections

Namespace FindViewSupplementTypes
Public MustInherit Class LogicalBinaryOperatorFindViewSupplementBase(Of TCriteria As {New, LogicalBinaryOperatorSearchCriteriaBase})
  Inherits FindViewSupplementBase

  Private mySupplements As New UniqueReferenceItemsCollection(Of FindViewSupplementBase)
  Public ReadOnly Property Supplements() As UniqueReferenceItemsCollection(Of FindViewSupplementBase)
    Get
      Return mySupplements
    End Get
  End Property

  Protected Sub New(ByVal name As String, ByVal ParamArray supplements() As FindViewSupplementBase)
    ' Needs at least one supplement, because the first one's Template becomes the composite's.
    MyBase.New(name, supplements(0).Template)
    For Each supplement As FindViewSupplementBase In supplements
      mySupplements.Add(supplement)
    Next
  End Sub

  Public Overrides Sub Check()
    MyBase.Check()
    If mySupplements.Count = 0 Then
      Throw New CheckFailureException(String.Format("At least one supplement must be added to FindViewSupplement '{0}'.", Name))
    End If
    For Each supplement As FindViewSupplementBase In mySupplements
      ' Data types are compared by reference against the first child's.
      If supplement.Template.DataType IsNot mySupplements(0).Template.DataType Then
        Throw New CheckFailureException(String.Format("All supplement templates of FindViewSupplement '{0}' must have the same data type.", Name))
      End If
      If supplement.Name <> Name Then
        Throw New CheckFailureException(String.Format("All Supplements of FindViewSupplement '{0}' must have exactly that Name also.", Name))
      End If
    Next
  End Sub

  Public Overrides Function CreateCriteria(ByVal enteredValue As Object, ByVal parameterName As String) As SupplementalSearchCriteria
    If String.IsNullOrEmpty(parameterName) Then Throw New ArgumentNullException("parameterName")
    If Not parameterName.StartsWith("@") Then Throw New ArgumentException("parameterName must start with an @ sign.", "parameterName")

    ' For example, with two FieldIsNull children and an entered False, both return Nothing, so
    ' Nothing is returned and no filter applies; with True, both contribute and are combined.
    Dim mainCriteria As TCriteria = Activator.CreateInstance(Of TCriteria)()
    For Each supplement As FindViewSupplementBase In mySupplements
      Dim resultCriteria As SupplementalSearchCriteria = supplement.CreateCriteria(enteredValue, parameterName)
      If resultCriteria IsNot Nothing Then
        mainCriteria.Criteria.Add(resultCriteria)
      End If
    Next
    If mainCriteria.Criteria.Count = 0 Then
      Return Nothing
    Else
      Return New SupplementalSearchCriteria(Me, parameterName, mainCriteria, enteredValue)
    End If
  End Function
End Class
End Namespace
