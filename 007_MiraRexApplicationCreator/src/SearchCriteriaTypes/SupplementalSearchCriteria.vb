' Wraps another criterion whose SQL is reused unchanged, while the parameter comes from a
' find-view supplement. GetSqlServerExpression delegates to the base criterion, and
' CreateSqlParameter builds the parameter from the supplement's template field under this
' criterion's validated name. The constant is held by ParameterizedSearchCriteriaBase, so a
' Nothing constant becomes DBNull.Value.
Imports System.Data.SqlClient

Namespace SearchCriteriaTypes
Public Class SupplementalSearchCriteria
    Inherits ParameterizedSearchCriteriaBase

#Region "Construction"
    Public Sub New(ByVal supplement As FindViewSupplementBase, ByVal parameterName As String, ByVal baseCriteria As SearchCriteriaBase, ByVal constant As Object)
        MyBase.New(parameterName, constant)
        If baseCriteria Is Nothing Then
            Throw New ArgumentNullException("baseCriteria")
        End If
        ' Only baseCriteria is checked, and supplement is first read in CreateSqlParameter through
        ' its Template.
        mySupplement = supplement
        myBaseCriteria = baseCriteria
    End Sub
#End Region

#Region "Properties"
    Private mySupplement As FindViewSupplementBase
    Public ReadOnly Property Supplement() As FindViewSupplementBase
        Get
            Return mySupplement
        End Get
    End Property

    Private myBaseCriteria As SearchCriteriaBase
    Public ReadOnly Property BaseCriteria() As SearchCriteriaBase
        Get
            Return myBaseCriteria
        End Get
    End Property

#End Region


#Region "Methods"

    Public Overrides Function CreateSqlParameter() As SqlClient.SqlParameter
        Dim p As SqlClient.SqlParameter = mySupplement.Template.CreateSqlServerParameter
        p.ParameterName = MyBase.ParameterName
        Dim s As MiraRex.ApplicationCreator.FieldTypes.StringField = TryCast(mySupplement.Template, FieldTypes.StringField)
        ' For a string template mapped to NVarChar, the size comes from MaxLength, so a MaxLength
        ' of 50 gives Size 50. Other types keep whatever the template produced.
        If Not s Is Nothing AndAlso p.SqlDbType = SqlDbType.NVarChar Then
            p.Size = s.MaxLength
        End If
        p.Direction = ParameterDirection.Input
        Return p
    End Function

    Public Overrides Function GetSqlServerExpression(ByVal style As SqlServer.SqlServerCriteriaStatementStyle) As String
        Return myBaseCriteria.GetSqlServerExpression(style)
    End Function

#End Region

End Class
End Namespace
