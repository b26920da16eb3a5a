' Compares one view field with a constant and renders the SQL Server condition, either with the
' value inlined as a literal or with a named parameter. Construction fixes the field and
' comparison, and for LIKE on string fields it rewrites user wildcards in the constant.
' GetSqlServerExpression picks the operator and switches to IS NULL or IS NOT NULL when the
' constant is DBNull. CreateSqlParameter builds the matching typed parameter from the field. The
' parameter name defaults to "@" plus the view field name.
Imports System.Data.SqlClient

Namespace SearchCriteriaTypes
Public Class ViewFieldSearchCriteriaBase
    Inherits ParameterizedSearchCriteriaBase

#Region "Construction"

    ''' <summary>
    ''' Stores the field and comparison. For a string field compared with StringLike, it turns user
    ''' wildcards into SQL ones: * to %, ? to _, a trailing %, and a leading % when
    ''' SearchMiddleByDefault is set. Example: "Mei*er?" becomes "Mei%er_%", or "%Mei%er_%" when
    ''' searching the middle.
    ''' </summary>
    Private Sub NewInternal(ByVal viewField As ViewField, ByVal comparison As ComparisonType, ByVal constant As Object)
        If viewField Is Nothing Then
            Throw New ArgumentNullException("viewField")
        End If
        myViewField = viewField
        myComparison = comparison
        Dim stringField As ApplicationCreator.FieldTypes.StringField = TryCast(viewField.Field, ApplicationCreator.FieldTypes.StringField)
        If Not stringField Is Nothing AndAlso comparison = ComparisonType.StringLike AndAlso TypeOf constant Is String Then
            Dim c As String = CType(constant, String)
            c = c.Replace("*"c, "%"c).Replace("?"c, "_"c)
            c &= "%"c
            If stringField.SearchMiddleByDefault Then c = "%" & c
            ' Overwrites the untranslated value that the base constructor already stored.
            MyBase.Constant = c
        End If
    End Sub

    Public Sub New(ByVal viewField As ViewField, ByVal comparison As ComparisonType, ByVal constant As Object)
        ' The default parameter name is "@" plus the view field name, for example "@Name".
        MyBase.New("@" & viewField.Name, constant)
        NewInternal(viewField, comparison, constant)
    End Sub

    Public Sub New(ByVal viewField As ViewField, ByVal comparison As ComparisonType, ByVal constantGetter As IConstantGetter)
        MyBase.New("@" & viewField.Name, constantGetter)
        ' DBNull is passed, so no wildcard translation happens here, and getter values reach the
        ' SQL as they are.
        NewInternal(viewField, comparison, DBNull.Value)
    End Sub

    Public Sub New(ByVal viewField As ViewField, ByVal comparison As ComparisonType, ByVal constant As Object, ByVal parameterName As String)
        MyBase.New("@" & viewField.Name, constant)
        NewInternal(viewField, comparison, constant)
        ' The explicit name replaces the default and must still pass the @ rule in
        ' ParameterizedSearchCriteriaBase.
        MyBase.ParameterName = parameterName
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' These flags make the SQL itself do the * and ? translation and append %, which NewInternal
    ''' does only for string constants given to the constructor.
    ''' </summary>
    Public Property UseReplaceWildcardExpressionForLike As Boolean
    Public Property AppendWildcardForLike As Boolean

    Private myViewField As ApplicationCreator.ViewField
    Public ReadOnly Property ViewField() As ApplicationCreator.ViewField
        Get
            Return myViewField
        End Get
    End Property

    Private myComparison As ComparisonType
    Public ReadOnly Property Comparison() As ComparisonType
        Get
            Return myComparison
        End Get
    End Property

#End Region

#Region "Methods"
    Public Overrides Function GetSqlServerExpression(ByVal style As SqlServer.SqlServerCriteriaStatementStyle) As String
        Dim constantExpression As String
        ' Literal mode formats the current constant into the SQL text, while parameter mode writes
        ' only ParameterName.
        If style.UseLiteralValues Then
            constantExpression = ViewField.Field.FormatValueForSqlServer(Constant)
        Else
            constantExpression = ParameterName
        End If
        Dim result As String = style.DottedTableAlias & myViewField.Name
        ' Constant is read again here, so with a getter the NULL branch follows the value at
        ' render time. A NULL constant allows only Equals (IS NULL) and Unequals (IS NOT NULL).
        If Convert.IsDBNull(Constant) Then
            Select Case myComparison
                Case ComparisonType.Equals
                    result &= " IS NULL"
                Case ComparisonType.Unequals
                    result &= " IS NOT NULL"
                Case Else
                    Throw New InvalidOperationException("Comparisons with NULL must be for equality or unequality.")
            End Select
        Else
            Select Case myComparison
                Case ComparisonType.Equals
                    result &= " = " & constantExpression
                Case ComparisonType.GreaterOrEqual
                    result &= " >= " & constantExpression
                Case ComparisonType.GreaterThan
                    result &= " > " & constantExpression
                Case ComparisonType.SmallerOrEqual
                    result &= " <= " & constantExpression
                Case ComparisonType.SmallerThan
                    result &= " < " & constantExpression
                Case ComparisonType.StringLike
                    result &= " LIKE "
                    ' Example with both flags, DottedTableAlias "t." and field Name: t.Name LIKE
                    ' REPLACE(REPLACE(@Name, N'*', N'%'), N'?', N'_') + N'%'.
                    If UseReplaceWildcardExpressionForLike Then
                        result &= "REPLACE(REPLACE(" & constantExpression & ", N'*', N'%'), N'?', N'_')"
                    Else
                        result &= constantExpression
                    End If
                    If AppendWildcardForLike Then
                        result &= " + N'%'"
                    End If
                Case ComparisonType.Unequals
                    result &= " <> " & constantExpression
                Case Else
                    Throw New NotImplementedException("Undefined ComparisonType.")
            End Select
        End If
        Return result
    End Function

    Public Overrides Function CreateSqlParameter() As SqlClient.SqlParameter
        ' The field supplies the parameter and its SqlDbType, and the name, source column and
        ' NVarChar size are then set from this criterion and the field.
        Dim p As SqlClient.SqlParameter = ViewField.Field.CreateSqlServerParameter
        p.ParameterName = MyBase.ParameterName
        p.SourceColumn = MiraRex.ApplicationCreator.SqlServer.SqlScriptCreator.GetFieldName(ViewField.Field, False, False)
        Dim s As MiraRex.ApplicationCreator.FieldTypes.StringField = TryCast(ViewField.Field, FieldTypes.StringField)
        ' Size follows MaxLength only when the field is a StringField whose parameter is NVarChar.
        If Not s Is Nothing AndAlso p.SqlDbType = SqlDbType.NVarChar Then
            p.Size = s.MaxLength
        End If
        p.Direction = ParameterDirection.Input
        Return p
    End Function

#End Region


End Class
End Namespace
