''' -----------------------------------------------------------------------------
''' <summary>
''' The different comparison types for the WHERE part of the SQL statement.
''' </summary>
''' -----------------------------------------------------------------------------
Public Enum ComparisonType
  ''' <summary>Equality.</summary>
  Equals = ComparisonType.Equal
  ''' <summary>Deprecated name for <see cref="Equals"/>.</summary>
  Equal = 0
  ''' <summary>Unequality.</summary>
  Unequals
  ''' <summary>Is smaller than.</summary>
  SmallerThan
  ''' <summary>Is smaller than or equal to.</summary>
  SmallerOrEqual
  ''' <summary>Is greater than.</summary>
  GreaterThan
  ''' <summary>Is greater than or equal to.</summary>
  GreaterOrEqual
  ''' <summary>Compare strings.</summary>
  StringLike
End Enum
