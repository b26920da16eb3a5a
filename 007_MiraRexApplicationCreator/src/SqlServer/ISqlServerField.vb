Imports System.Diagnostics.CodeAnalysis
Imports System.Data.SqlClient
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace SqlServer

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' When implemented by a field, the field can be formatted and used in a
  ''' database-dependent way as well. Therefore, it inherits all requirements from
  ''' the <see cref="ISqlFormattable">base interface</see>, extended by requirements specific
  ''' to a database in the SQL Server dialect.
  ''' </summary>
  ''' -----------------------------------------------------------------------------
  Public Interface ISqlServerField

    ''' <summary>
    ''' Creates the Field's SqlParameter. This is useful for bulk inserts and
    ''' updates.
    ''' </summary>
    Function CreateSqlServerParameter() As SqlParameter

    ''' <summary>
    ''' The check condition or Nothing if no condition.
    ''' </summary>
    ''' <param name="conditionBuilder">the condition builder in which the condition can operate</param>
    ''' <param name="serverFieldName">the name of the server field, which is e.g. dependent on whether it is the new or the old field when updating a field</param>
    Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder, ByVal serverFieldName As String)

    ''' <summary>
    ''' The URL parameter is returned as a String, which rule CA1055 flags for URI results. The
    ''' suppression keeps the signature as it is.
    ''' </summary>
    <SuppressMessage("Microsoft.Design", "CA1055:UriReturnValuesShouldNotBeStrings")> _
    Function FormatValueForSqlServerReportingServicesUrlParameter(ByVal value As Object) As String

    ''' <summary>
    ''' Returns this field's SQL Server script text. fieldNameFillLength is passed in by the caller
    ''' producing the script.
    ''' </summary>
    Function GetSqlServerFieldScript(ByVal fieldNameFillLength As Integer) As String


  End Interface


End Namespace
