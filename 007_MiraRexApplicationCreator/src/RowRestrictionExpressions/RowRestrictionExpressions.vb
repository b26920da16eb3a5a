Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SqlServer
Imports MiraRex.Utilities


Namespace RowRestrictionExpressions
Public Class AndExpression
  Inherits RowRestrictionExpressionLogicalMultiOpBase


  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal expression1 As IRowRestrictionExpression, ByVal expression2 As IRowRestrictionExpression)
    MyBase.New(expression1, expression2)
  End Sub

  Public Overrides ReadOnly Property OperatorSymbol As String
    Get
      Return "AND"
    End Get
  End Property

  Public Overrides Function GetSqlServerCondition(ByVal args As GetSqlServerConditionArgs) As String
    Return Me.GetGenericSqlServerCondition("AND", args)
  End Function

End Class

Public Class OrExpression
  Inherits RowRestrictionExpressionLogicalMultiOpBase

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal expression1 As IRowRestrictionExpression, ByVal expression2 As IRowRestrictionExpression)
    MyBase.New(expression1, expression2)
  End Sub


  Public Overrides ReadOnly Property OperatorSymbol As String
    Get
      Return "OR"
    End Get
  End Property


  Public Overrides Function GetSqlServerCondition(ByVal args As GetSqlServerConditionArgs) As String
    Return Me.GetGenericSqlServerCondition("OR", args)
  End Function
End Class

Public Class NotExpression
  Inherits RowRestrictionExpressionLogicalUnOpBase

  Public Sub New(ByVal expression As IRowRestrictionExpression)
    MyBase.New(expression)
  End Sub

  Public Overrides ReadOnly Property OperatorSymbol As String
    Get
      Return "NOT"
    End Get
  End Property

  ''' <summary>
  ''' The operand keeps its own parentheses, e.g. "NOT((a = b))".
  ''' </summary>
  Public Overrides Function GetSqlServerCondition(ByVal args As GetSqlServerConditionArgs) As String
    Return String.Format("NOT({0})", Me.Expression.GetSqlServerCondition(args))
  End Function
End Class

Public Class IsNullExpression
  Inherits RowRestrictionExpressionLogicalUnOpBase

  Public Sub New(ByVal expression As IRowRestrictionExpression)
    MyBase.New(expression)
  End Sub

  Public Overrides ReadOnly Property OperatorSymbol As String
    Get
      Return "ISNULL"
    End Get
  End Property

  Public Overrides Function GetSqlServerCondition(ByVal args As GetSqlServerConditionArgs) As String
    ' Example: "(x IS NULL)". In the documentation it appears as an "ISNULL" block.
    Return String.Format("({0} IS NULL)", Me.Expression.GetSqlServerCondition(args))
  End Function
End Class

''' <summary>
''' The SQL checks myRole, but the documentation writes only "CURRENTUSER" and does not show the
''' role.
''' </summary>
Public Class CurrentUserIsInRoleExpression
  Implements IRowRestrictionExpression

  Private myRole As Role

  Public Sub New(ByVal role As Role)
    If (role Is Nothing) Then
      Throw New ArgumentNullException("role")
    End If

    myRole = role
  End Sub

  Public ReadOnly Property Role As Role
    Get
      Return myRole
    End Get
  End Property


  Public Function GetSqlServerCondition(ByVal args As GetSqlServerConditionArgs) As String Implements ISqlServerCondition.GetSqlServerCondition
    Return SqlScriptCreator.GetCurrentUserIsInRoleExpression(myRole)
  End Function

  Public Sub Check() Implements IRowRestrictionExpression.Check
  End Sub

  Public Sub Document(ByVal documenter As RowRestrictionDocumenter) Implements IRowRestrictionExpression.Document
    documenter.Write("CURRENTUSER")
  End Sub
End Class

Public Class FieldTerm
  Inherits RowRestrictionExpressionTermBase

  Private myField As Field
  Private myRespectParameterTable As Boolean

  Public Sub New(ByVal field As Field)
    If (field Is Nothing) Then
      Throw New ArgumentNullException("field")
    End If

    myField = field
  End Sub

  Public Sub New(ByVal field As Field, ByVal respectParameterTable As Boolean)
    If (field Is Nothing) Then
      Throw New ArgumentNullException("field")
    End If

    myField = field
    myRespectParameterTable = respectParameterTable
  End Sub

  Public ReadOnly Property Field As Field
    Get
      Return myField
    End Get
  End Property

  Public ReadOnly Property RespectParameterTable As Boolean
    Get
      Return myRespectParameterTable
    End Get
  End Property

  Public Overrides Sub Document(ByVal documenter As RowRestrictionDocumenter)
    documenter.WriteFieldName(Me.Field)
  End Sub

  Public Overrides Function GetSqlServerCondition(ByVal args As GetSqlServerConditionArgs) As String
    ' Only when RespectParameterTable is set and the field belongs to args.ParameterTable is
    ' FieldSourceForParameterTable used; otherwise args.FieldSource is used.
    If (Me.RespectParameterTable) AndAlso (Me.Field.Parent Is args.ParameterTable) Then
      Return SqlScriptCreator.GetFieldSource(Me.Field, args.FieldSourceForParameterTable)
    Else
      Return SqlScriptCreator.GetFieldSource(Me.Field, args.FieldSource)
    End If
  End Function
End Class

Public Class ArbitraryRestrictionTerm
  Inherits RowRestrictionExpressionTermBase

  Private myRestriction As ArbitraryRestriction

  Public Sub New(ByVal restriction As ArbitraryRestriction)
    If (restriction Is Nothing) Then
      Throw New ArgumentNullException("restriction")
    End If

    myRestriction = restriction
  End Sub

  Public ReadOnly Property Restriction As ArbitraryRestriction
    Get
      Return myRestriction
    End Get
  End Property

  Public Overrides Sub Document(ByVal documenter As RowRestrictionDocumenter)
    documenter.Write("@" + myRestriction.Name)
  End Sub

  Public Overrides Function GetSqlServerCondition(ByVal args As GetSqlServerConditionArgs) As String
    Return "@" + myRestriction.Name
  End Function
End Class

Public Class BooleanConstantTerm
  Inherits RowRestrictionExpressionTermBase

  Private myValue As Boolean

  Public Sub New(ByVal value As Boolean)
    myValue = value
  End Sub

  Public Property Value As Boolean
    Get
      Return myValue
    End Get
    Set(ByVal value As Boolean)
      myValue = value
    End Set
  End Property

  Public Overrides Sub Document(ByVal documenter As RowRestrictionDocumenter)
    documenter.Write(myValue.ToString())
  End Sub

  Public Overrides Function GetSqlServerCondition(ByVal args As GetSqlServerConditionArgs) As String
    ' SQL Server has no boolean literal, so the value becomes 1 or 0. The documentation shows
    ' "True" or "False".
    Return If(myValue, "1", "0")
  End Function
End Class

Partial Public Class EnumerationConstantTerm
  Inherits RowRestrictionExpressionTermBase

  Public Sub New(ByVal value As EnumerationField.Entry)
    If (value Is Nothing) Then
      Throw New ArgumentNullException("value")
    End If
    ' Value is never Nothing; both the constructor and the setter reject it.
    myValue = value
  End Sub

  Public Property Value As EnumerationField.Entry
    Get
      Return myValue
    End Get
    Set(ByVal value As EnumerationField.Entry)
      If (value Is Nothing) Then
        Throw New ArgumentNullException("Value")
      End If

      myValue = value
    End Set
  End Property


  Public Overrides Sub Document(ByVal documenter As RowRestrictionDocumenter)
    documenter.Write(myValue.Name)
  End Sub

  Public Overrides Function GetSqlServerCondition(ByVal args As GetSqlServerConditionArgs) As String
    ' SQL uses the entry's Value; the documentation uses its Name.
    Return myValue.Value.ToString()
  End Function
End Class

Partial Public Class StringConstantTerm
  Inherits RowRestrictionExpressionTermBase

  Private myFormattingField As StringField
  Private myValue As String

  Public Sub New(ByVal value As String)
    ' This field is used only to format the literal, for VB in the documentation and for SQL
    ' Server in the condition.
    myFormattingField = New StringField("F", True, 1, 1000)
    If (value Is Nothing) Then
      Throw New ArgumentNullException("value")
    End If
    myValue = value
  End Sub


  Public Property Value As String
    Get
      Return myValue
    End Get
    Set(ByVal value As String)
      If (value Is Nothing) Then
        Throw New PropertyNullException("Value")
      End If
      myValue = value
    End Set
  End Property

  Public Overrides Sub Document(ByVal documenter As RowRestrictionDocumenter)
    documenter.Write(Me.myFormattingField.FormatValueForVb(myValue))
  End Sub

  Public Overrides Function GetSqlServerCondition(ByVal args As GetSqlServerConditionArgs) As String
    Return Me.myFormattingField.FormatValueForSqlServer(myValue)
  End Function
End Class

Public Class CurrentUserTerm
  Inherits RowRestrictionExpressionTermBase

  Public Sub New()
    MyBase.New()
  End Sub


  Public Overrides Sub Document(ByVal documenter As RowRestrictionDocumenter)
    documenter.Write("CURRENTUSER")
  End Sub


  Public Overrides Function GetSqlServerCondition(ByVal args As GetSqlServerConditionArgs) As String
    ' SYSTEM_USER is SQL Server's login name for the current session.
    Return "SYSTEM_USER"
  End Function
End Class

''' <summary>
''' Both terms are required. The SQL form is "(left op right)". In the documentation, non-breaking
''' spaces surround the operator so the comparison does not wrap.
''' </summary>
Public Class ComparisonRowRestrictionExpression
  Implements IRowRestrictionExpression

  Private myLeftTerm As RowRestrictionExpressionTermBase
  Private myComparison As ComparisonType
  Private myRightTerm As RowRestrictionExpressionTermBase

  Public Sub New(ByVal leftTerm As RowRestrictionExpressionTermBase, ByVal comparison As ComparisonType, ByVal rightTerm As RowRestrictionExpressionTermBase)
    If (leftTerm Is Nothing) Then
      Throw New ArgumentNullException("leftTerm")
    ElseIf (rightTerm Is Nothing) Then
      Throw New ArgumentNullException("rightTerm")
    End If

    myLeftTerm = leftTerm
    myComparison = comparison
    myRightTerm = rightTerm
  End Sub

  Public ReadOnly Property LeftTerm As RowRestrictionExpressionTermBase
    Get
      Return myLeftTerm
    End Get
  End Property

  Public ReadOnly Property RightTerm As RowRestrictionExpressionTermBase
    Get
      Return myRightTerm
    End Get
  End Property

  Public ReadOnly Property Comparison As ComparisonType
    Get
      Return myComparison
    End Get
  End Property


  Public Function GetSqlServerCondition(ByVal args As GetSqlServerConditionArgs) As String Implements ISqlServerCondition.GetSqlServerCondition
    Return String.Format("({0} {1} {2})", myLeftTerm.GetSqlServerCondition(args), SqlScriptCreator.GetComparisonOperator(myComparison), myRightTerm.GetSqlServerCondition(args))
  End Function

  Public Sub Check() Implements IRowRestrictionExpression.Check
  End Sub

  Public Sub Document(ByVal documenter As RowRestrictionDocumenter) Implements IRowRestrictionExpression.Document
    myLeftTerm.Document(documenter)
    documenter.WriteFixedBlank()
    documenter.Write(SqlScriptCreator.GetComparisonOperator(myComparison))
    documenter.WriteFixedBlank()
    myRightTerm.Document(documenter)
  End Sub
End Class

Public Class ContainsSystemUserExpression
  Inherits ComparisonRowRestrictionExpression

  Public Sub New(ByVal table As Table)
    ' A table without a system user name field makes FieldTerm throw ArgumentNullException.
    MyBase.New(New FieldTerm(table.FindSystemUserNameField()), ComparisonType.Equals, New CurrentUserTerm())
  End Sub

  Public Sub New(ByVal field As SystemUserNameField)
    MyBase.New(New FieldTerm(field), ComparisonType.Equals, New CurrentUserTerm())
  End Sub
End Class

Public Class FieldEqualsFieldExpression
    Inherits ComparisonRowRestrictionExpression

    Public Sub New(ByVal field1 As Field, ByVal field2 As Field)
        ' MyBase.New runs first, so a Nothing field throws from FieldTerm before these checks.
        ' field2 respects the parameter table.
        MyBase.New(New FieldTerm(field1), ComparisonType.Equals, New FieldTerm(field2, True))
        If (field1 Is field2) Then
            Throw New ArgumentException("field1 and field2 must be different")
        End If
        If (field1.SqlServerMainTypeName <> field2.SqlServerMainTypeName) Then
            Throw New ArgumentException("field1 and field2 must have the same SqlServerMainTypeName.")
        End If
    End Sub
End Class

End Namespace
