Namespace FieldTypes
  ''' <summary>
  ''' SQL Server TIMESTAMP (rowversion) column, set by the server on every write. It is never
  ''' nullable.
  ''' </summary>
  Public Class TimestampField
    Inherits Field

    Public Sub New(ByVal name As String)
      MyBase.New(name, False)
    End Sub

    ''' <summary>
    ''' Returns whether this field is indexable.
    ''' </summary>
    Public Overrides ReadOnly Property IsIndexable() As Boolean
      Get
        Return False
      End Get
    End Property

    ''' <summary>
    ''' Returns the name of the Visual Basic type associated with this field type.
    ''' </summary>
    Public Overrides ReadOnly Property VbTypeName() As String
      Get
        Return "Object"
      End Get
    End Property

    Public Overrides ReadOnly Property IsServerDetermined() As Boolean
      Get
        Return True
      End Get
    End Property

    ''' <summary>
    ''' Returns the data type of this field.
    ''' </summary>
    Public Overrides ReadOnly Property DataType() As System.Type
      Get
        ' Only the array type matters here. The length does not affect GetType, although a
        ' rowversion is eight bytes.
        Dim field As Byte() = New Byte(7) {}

        Return field.GetType()
      End Get
    End Property

    ''' <summary>
    ''' Returns the name of the SQL Server type associated with this field type.
    ''' </summary>
    Public Overrides ReadOnly Property SqlServerTypeName() As String
      Get
        Return "TIMESTAMP"
      End Get
    End Property

    ''' <summary>
    ''' Returns a parameter suited to insert values of this field into the DB.
    ''' </summary>
    Public Overrides Function CreateSqlServerParameter() As System.Data.SqlClient.SqlParameter
      ' Typed as Timestamp so the parameter carries the row version as binary.
      Return New System.Data.SqlClient.SqlParameter(Me.Name, SqlDbType.Timestamp)
    End Function
  End Class
End Namespace
