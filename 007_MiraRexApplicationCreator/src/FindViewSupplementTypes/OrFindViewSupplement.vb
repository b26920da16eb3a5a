' Combines child supplements through OrSearchCriteria, relying on the shared base for the
' template, checks and criteria building.
Option Explicit On 
Option Strict On

Imports MiraRex.ApplicationCreator.SearchCriteriaTypes

Namespace FindViewSupplementTypes
Public Class OrFindViewSupplement
  Inherits LogicalBinaryOperatorFindViewSupplementBase(Of OrSearchCriteria)

  Public Sub New(ByVal name As String, ByVal ParamArray supplements() As FindViewSupplementBase)
    MyBase.New(name, supplements)
  End Sub
End Class
End Namespace
