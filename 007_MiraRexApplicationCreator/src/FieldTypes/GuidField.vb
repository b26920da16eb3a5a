Namespace FieldTypes

  ''' <summary>
  ''' Field type for Guid values. VB literals are double-quoted strings, SQL literals are
  ''' single-quoted strings, and Guid.Empty stands for null in generated code and in the database.
  ''' </summary>
  Public Class GuidField
    Inherits Field

    ''' <summary>
    ''' Creates a <see cref="GuidField"/> instance that represents
    ''' a globally unique identifier.
    ''' </summary>
    ''' <param name="name">The name of the field to be constructed.</param>
    ''' <param name="isNullable">Specifies whether the field is allowed
    ''' to accept <c>Null</c> values. This parameter is only used during
    ''' application check. When using the DataGate, you can control this
    ''' value by accessing the <see cref="Field.IsNullable"/> property.</param>
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
      MyBase.New(name, isNullable)
    End Sub

    ''' <summary>
    ''' Gets the Field's name in the Microsoft .Net framework.
    ''' </summary>
    Public Overrides ReadOnly Property VbTypeName() As String
      Get
        Return "System.Guid"
      End Get
    End Property

    ''' <summary>
    ''' Gets the .net type of this field.
    ''' </summary>
    Public Overrides ReadOnly Property DataType() As System.Type
      Get
        ' Same type as GetType(Guid). Guid.Empty only serves as an instance to read the type from.
        Return Guid.Empty.GetType()
      End Get
    End Property

    ''' <summary>
    ''' Gets the type of the field in the Microsoft SQL Server database, asw it shall appear in documentation.
    ''' It can be the same than in the SQL Server specific type.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>Not to be changed without consulting the <see cref="CreateSqlServerParameter"/> function in Field class</remarks>
    ''' <seelso cref="CreateSqlServerParameter"/>
    Public Overrides ReadOnly Property SqlServerTypeName() As String
      Get
        ' Must stay in step with the SqlDbType.UniqueIdentifier used in CreateSqlServerParameter
        ' below.
        Return "UNIQUEIDENTIFIER"
      End Get
    End Property

    ''' <summary>
    ''' Creates the Field's SqlParameter. This is useful for bulk inserts and
    ''' updates.
    ''' </summary>
    ''' <remarks>
    ''' Overrides the function in Field to specify the particular field type.
    ''' </remarks>
    Public Overrides Function CreateSqlServerParameter() As System.Data.SqlClient.SqlParameter
      ' The parameter carries only the field name and the UniqueIdentifier type. No value is set
      ' here.
      Return New SqlClient.SqlParameter(Me.Name, SqlDbType.UniqueIdentifier)
    End Function

    ''' <summary>
    ''' Formats <paramref name="value"/> such that it is recognized as literal
    ''' of the fields data type in the Microsoft Visual Basic code.
    ''' </summary>
    ''' <param name="value">Object to be converted (<c>Nothing</c> is allowed).</param>
    ''' <returns><paramref name="value"/> formatted for use in Visual Basic code.</returns>
    ''' <remarks>
    ''' If the value is <see cref="System.DBNull.Value"/> or <c>Nothing</c>, an empty string is returned.
    ''' </remarks>
    Public Overrides Function FormatValueForVb(ByVal value As Object) As String

      ' Both Nothing and DBNull yield an empty string, not the VB keyword Nothing.
      If value Is Nothing OrElse TypeOf (value) Is DBNull Then
        Return String.Empty
      End If

      ' Only a Guid is accepted; any other type makes DirectCast throw InvalidCastException.
      ' ToString gives 36 characters with hyphens, so the result is 38 characters including the
      ' quotes.
      Return String.Concat("""", DirectCast(value, Guid).ToString(), """")

    End Function

    ''' <summary>
    ''' Formats <paramref name="value"/> such that it is recognized as literal
    ''' of the type's data type in SQL Server.
    ''' </summary>
    ''' <param name="value">Object to be converted (<c>Nothing</c> is allowed).</param>
    ''' <returns><paramref name="value"/> formatted for use in SQL.</returns>
    ''' <remarks>
    ''' If the value is <see cref="System.DBNull.Value"/> or <c>Nothing</c>, the SQL literal NULL is returned.
    ''' </remarks>
    Public Overrides Function FormatValueForSqlServer(ByVal value As Object) As String

      ' Returns the unquoted SQL keyword NULL, whereas FormatValueForVb returns an empty string.
      If value Is Nothing OrElse TypeOf (value) Is DBNull Then
        Return "NULL"
      End If

      ' The Guid text holds only hex digits and hyphens, so no quote doubling is needed. The
      ' literal is 38 characters long.
      Return String.Concat("'", DirectCast(value, Guid).ToString(), "'")

    End Function

    ''' <summary>
    ''' The null code for Guid variables.
    ''' </summary>
    Protected Overrides ReadOnly Property DataGateNullValueCode() As String
      Get
        ' This code text names the null value. ConvertToDatabaseRepresentation treats the same
        ' Guid.Empty as DBNull.
        Return "System.Guid.Empty"
      End Get
    End Property

    ''' <summary>
    ''' The styles to be used in code generation.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>Allows null representation and nullable data types, if Field is nullable.</remarks>
    Protected Overrides ReadOnly Property DataGateFieldStyle() As Field.DataGateFieldStyles
      Get
        ' Or keeps whatever styles the base class sets and adds the nullable-type and null-code
        ' styles on top.
        Return MyBase.DataGateFieldStyle Or Field.DataGateFieldStyles.UseNullCodeInSetter Or Field.DataGateFieldStyles.TreatAsNullableInGetterForValueType Or Field.DataGateFieldStyles.UseNullableTypeAsPropertyType Or Field.DataGateFieldStyles.UseNullableTypeInSetterTypeParameter
      End Get
    End Property

    ''' <summary>
    ''' Converts <paramref name="value"/> to a database value.
    ''' </summary>
    Public Overrides Function ConvertToDatabaseRepresentation(ByVal value As Object) As Object
      ' Guid.Empty counts as no value and is stored as DBNull. A value that is not a Guid makes
      ' CompareTo throw ArgumentException.
      If value Is Nothing OrElse Guid.Empty.CompareTo(value) = 0 Then
        Return DBNull.Value
      End If
      ' A non-empty Guid is returned unchanged.
      Return value
    End Function

  End Class

End Namespace
