Namespace SearchCriteriaTypes
''' <summary>
''' A search criteria that contains a native SQL expression.
''' </summary>
Public Class DirectSqlSearchCriteria
    Inherits SearchCriteriaBase

#Region "Construction"
    Public Sub New(ByVal sqlExpression As String)
        SetExpression(sqlExpression)
    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' Sets the SQL expression.
    ''' </summary>
    ''' <param name="sqlExpression">The expression to set.</param>
    ''' <exception cref="ArgumentNullException">The expression is empty.</exception>
    Private Sub SetExpression(ByVal sqlExpression As String)
        ' An empty string is rejected like Nothing, and both raise ArgumentNullException.
        If sqlExpression Is Nothing OrElse sqlExpression.Length = 0 Then
            Throw New ArgumentNullException("sqlExpression")
        End If
        mySqlExpression = sqlExpression
    End Sub

    Private mySqlExpression As String
    ''' <summary>
    ''' Gets or sets the SQL expression.
    ''' </summary>
    ''' <value>The SQL expression of this criterion.</value>
    ''' <exception cref="ArgumentNullException">The value to set is empty.</exception>
    Public Property SqlExpression() As String
        Get
            Return mySqlExpression
        End Get
        Set(value As String)
            ' The setter applies the same check as the constructor.
            SetExpression(value)
        End Set
    End Property
#End Region

#Region "ISearchCriteria Member"

    Public Overrides Function GetSqlServerExpression(ByVal style As SqlServer.SqlServerCriteriaStatementStyle) As String
        ' The text is returned verbatim and the style is ignored. It gets no table alias prefix
        ' and adds no parameters, so it must be complete SQL Server syntax on its own.
        Return mySqlExpression
    End Function

#End Region


End Class
End Namespace
