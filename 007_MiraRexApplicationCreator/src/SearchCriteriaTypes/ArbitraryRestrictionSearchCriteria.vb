' Turns an arbitrary restriction into an Equals criterion on its find-view field, with a
' uniqueidentifier input parameter named after the restriction.
Namespace SearchCriteriaTypes
Public Class ArbitraryRestrictionSearchCriteria
    Inherits ViewFieldSearchCriteriaBase

    Public Sub New(ByVal restriction As ArbitraryRestrictionExpression)
        MyBase.New(restriction.FindViewField, ComparisonType.Equals, restriction.Restriction.Value)
        myRestriction = restriction
        ' Replaces the default "@" plus view-field name set by the base constructor, so the
        ' restriction's name must be non-empty to pass the @ rule.
        MyBase.ParameterName = "@" & myRestriction.Restriction.Name
    End Sub

    Private myRestriction As ArbitraryRestrictionExpression

    Public Overrides Function CreateSqlParameter() As System.Data.SqlClient.SqlParameter
        Dim p As New System.Data.SqlClient.SqlParameter()
        p.ParameterName = MyBase.ParameterName
        p.SqlDbType = System.Data.SqlDbType.UniqueIdentifier
        p.Direction = System.Data.ParameterDirection.Input
        Return p
    End Function
End Class
End Namespace
