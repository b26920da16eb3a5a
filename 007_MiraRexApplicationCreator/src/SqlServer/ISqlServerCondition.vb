Namespace SqlServer

  ''' <summary>
  ''' When implemented, a condition can be expressed in the SQL Server dialect.
  ''' </summary>
  Public Interface ISqlServerCondition

    ''' <summary>
    ''' Returns this condition as SQL Server text built from args.
    ''' </summary>
    Function GetSqlServerCondition(ByVal args As GetSqlServerConditionArgs) As String

    Sub Document(ByVal documenter As RowRestrictionDocumenter)

    ''' <summary>
    ''' Defines where the fields of the condition come from.
    ''' </summary>
    Enum FieldSource
      ''' <summary>
      ''' The values are explicit, so stored field sources stay stable. NativeTable is 0 and
      ''' therefore the default.
      ''' </summary>
      NativeTable = 0
      VisibilityView = 1
      InsertParameter = 2
      FindView = 3
    End Enum

  End Interface

  ''' <summary>
  ''' When implemented, search criteria can be expressed in the SQL Server dialect.
  ''' </summary>
  Public Interface ISqlServerCriteria

    Function GetSqlServerExpression(ByVal style As SqlServerCriteriaStatementStyle) As String

  End Interface

End Namespace
