Namespace SqlServer

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' When implemented by an object (usually field, less commonly table, application,
  ''' external database) this interface checks the object integrity via SQL Server
  ''' during check of the application.
  ''' </summary>
  ''' -----------------------------------------------------------------------------
  Public Interface ISqlServerCheckable
    ''' <summary>
    ''' Add the SQL Server expressions that check the properties of this database object to
    ''' <paramref name="conditionBuilder"/>.
    ''' </summary>
    ''' <param name="conditionBuilder">factory for conditions</param>
    Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder)
    ReadOnly Property HasSqlServerCheckExpression() As Boolean

  End Interface

End Namespace
