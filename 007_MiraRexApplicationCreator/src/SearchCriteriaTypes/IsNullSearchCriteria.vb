' Builds a criterion on the view field with a DBNull constant and Equals comparison, then replaces
' its parameter name with the caller's.
Namespace SearchCriteriaTypes
Public Class IsNullSearchCriteria
    Inherits NumberedViewFieldSearchCriteria
    Public Sub New(ByVal viewField As ApplicationCreator.ViewField, ByVal parameterName As String)
        MyBase.New(viewField, ComparisonType.Equals, DBNull.Value)
        MyBase.ParameterName = parameterName
    End Sub
End Class
End Namespace
