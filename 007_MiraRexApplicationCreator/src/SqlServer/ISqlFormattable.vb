Imports System.Collections.Specialized
Imports System.Data.SqlClient
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace SqlServer

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' When implemented, a type (along with its <see cref="[of Field]">Field class</see>) supports
  ''' (other than callback) formatting to Microsoft SQL Server.
  ''' </summary>
  ''' -----------------------------------------------------------------------------
  Public Interface ISqlFormattable

    ''' <summary>
    ''' Formats <paramref name="value"/> such that it is recognized as literal
    ''' of the type's data type in SQL Server.
    ''' </summary>
    ''' <param name="value">Object to be converted (<c>Nothing</c> is allowed).</param>
    ''' <returns><paramref name="value"/> formatted for use in SQL.</returns>
    ''' <remarks>
    ''' If the value is <see cref="System.DBNull.Value"/> or <c>Nothing</c>, the null literal SQL (i.e., the empty string or NULL) is returned.
    ''' </remarks>
    Function FormatValueForSqlServer(ByVal value As Object) As String

    ''' <summary>
    ''' Retrieves the SQL Expression that stands for the type as "formatted" value
    ''' (usually text) suitable for converting a value of that type into text.
    ''' Fields that provide human readable Values (e.g., PasswordField) should use this
    ''' to return their human readable value to be put into text controls, labels, etc.
    ''' </summary>
    ''' <param name="tableAliasToUse">The alias of the name to be used for the table containing this type.</param>
    ''' <param name="nestingLevel">Number of layers to go down in the recursive referencing expansion; 1 to show only the value of a directly referenced field (i.e. the whole table row is represented by 1 value). 2 to show the values from indirectly referenced tables as well. Negative number or 0 for no nesting limit.</param>
    ''' <param name="potentialGroupByExpressions">a reference to a <see cref="StringCollection"/> which contains all the columns in general to be put in the GROUP BY clause in case of awe need a grouping.</param>
    ''' <returns>An SQL expression displaying human readable value that represents the type (e.g., CONVERT(Text, SomeDateColumn, 104) for some date field).</returns>
    ''' <remarks>
    ''' Returns the expression as a <em>formatted</em> text representation.
    ''' For binary fields, no conversion is done under most circumstances.
    ''' </remarks>
    Function GetSqlToStringExpression(ByVal tableAliasToUse As String, ByVal nestingLevel As Integer, ByVal potentialGroupByExpressions As StringCollection) As String

    ''' <summary>
    ''' This is the same as <see cref="GetSqlToStringExpression"/>, except it always returns
    ''' a representation suitable for human reading. This excludes only a few fields that have
    ''' no representation apt for being read by humans; an example is <see cref="BinaryField"/>.
    ''' </summary>
    ''' <param name="tableAliasToUse">The alias of the name to be used for the table containing this type.</param>
    ''' <param name="potentialGroupByExpressions">is a reference to a collection of strings describing all fields to be used in the GROUP BY part in case we group by values of this field.</param>
    ''' <returns>An SQL expression displaying human readable value that represents the type (e.g., CONVERT(Text, SomeDateColumn, 104) for some date field) or <c>Nothing</c> if no human readable field is available.</returns>
    ''' <remarks>The nesting level information is not given here. If you need it, use <see cref="ISqlFormattable.GetSqlToStringExpression"/> and pass 1 for one level and -1 for no nesting limit.</remarks>
    Function GetHumanReadableValueExpression(ByVal tableAliasToUse As String, ByVal potentialGroupByExpressions As StringCollection) As String

    Property FormatString() As String

    ReadOnly Property IsValueHumanReadable() As Boolean

    ReadOnly Property SupportsStatisticalComputations() As Boolean

    ReadOnly Property SupportsMinMaxComputations() As Boolean

  End Interface

End Namespace
