Namespace DataAccessorTypes
  ''' <summary>
  ''' A DetailTableAccessor allows you to access data from a table that contains a reference to a record
  ''' of another table.
  ''' </summary>
  Public Class DetailTableAccessor
    Inherits DataAccessor

#Region "Constructors"
    ''' <summary>
    ''' Creates a new DetailTableAccessor for the given reference field.
    ''' </summary>
    ''' <param name="referenceField">The reference field that points to the master record.</param>
    Public Sub New(ByVal referenceField As FieldTypes.ReferenceField)
      ' The table read is the reference field's Parent, so the field must belong to the detail
      ' table. This constructor loads no data.
      MyBase.New(DefaultObjects.DBFactory, referenceField.Parent.EditView, referenceField)
    End Sub

    ''' <summary>
    ''' Guid.Empty becomes DBNull.Value and any other Guid is passed on boxed, so an empty reference
    ''' reaches LoadData as a database null rather than as Guid.Empty.
    ''' </summary>
    Private Shared Function NulledGuid(ByVal value As Guid) As Object
      If value = Guid.Empty Then Return System.DBNull.Value
      Return value
    End Function

    ''' <summary>
    ''' Creates a new DetailTableAccessor for the given reference field for all records for which the reference field contains the given reference value.
    ''' </summary>
    ''' <param name="referenceField">The reference field that points to the master record.</param>
    ''' <param name="referenceValue">The reference value that needs to be contained in the reference field.</param>
    Public Sub New(ByVal referenceField As FieldTypes.ReferenceField, ByVal referenceValue As Guid)
      MyBase.New(DefaultObjects.DBFactory, referenceField.Parent.EditView, referenceField)
      ' Loading runs inside the constructor, after the base has set up the view and reference
      ' field; any failure in LoadData is raised from New.
      LoadData(False, NulledGuid(referenceValue))
    End Sub

    ''' <summary>
    ''' Creates a new DetailTableAccessor for the given reference field for all records for which the reference field contains the given reference value.
    ''' Loading will be done within the given transaction.
    ''' </summary>
    ''' <param name="referenceField">The reference field that points to the master record.</param>
    ''' <param name="referenceValue">The reference value that needs to be contained in the reference field.</param>
    ''' <param name="transaction">The transaction within whose scope the data should be loaded.</param>
    Public Sub New(ByVal referenceField As FieldTypes.ReferenceField, ByVal referenceValue As Guid, ByVal transaction As System.Data.IDbTransaction)
      MyBase.New(DefaultObjects.DBFactory, referenceField.Parent.EditView, referenceField)
      ' The transaction is only passed on; this constructor neither commits, rolls back nor
      ' disposes it, so the caller keeps ownership.
      LoadData(transaction, False, NulledGuid(referenceValue))
    End Sub

    ''' <summary>
    ''' Creates a new DetailTableAccessor for the given table and reference field.
    ''' </summary>
    ''' <param name="table">The detail table to access.</param>
    ''' <param name="referenceFieldName">The reference field referring to the master table.</param>
    Public Sub New(ByVal table As Table, ByVal referenceFieldName As String)
      ' CType throws InvalidCastException if the named field exists but is not a ReferenceField.
      MyBase.New(DefaultObjects.DBFactory, table.EditView, CType(table.Fields(referenceFieldName), FieldTypes.ReferenceField))
    End Sub

    ''' <summary>
    ''' Creates a new DetailTableAccessor for the given table and reference field for all records in which the reference field contains the given reference value.
    ''' </summary>
    ''' <param name="table">The detail table to access.</param>
    ''' <param name="referenceFieldName">The reference field referring to the master table.</param>
    ''' <param name="referenceValue">The reference value that needs to be contained by the reference field.</param>
    Public Sub New(ByVal table As Table, ByVal referenceFieldName As String, ByVal referenceValue As Guid)
      ' Same cast rule as above; the reference value goes through NulledGuid before loading.
      MyBase.New(DefaultObjects.DBFactory, table.EditView, CType(table.Fields(referenceFieldName), FieldTypes.ReferenceField))
      LoadData(False, NulledGuid(referenceValue))
    End Sub

    ''' <summary>
    ''' Creates a new DetailTableAccessor for the given table and reference field for all records in which the reference field contains the given reference value.
    ''' Loading will be done within the given transaction.
    ''' </summary>
    ''' <param name="table">The detail table to access.</param>
    ''' <param name="referenceFieldName">The reference field referring to the master table.</param>
    ''' <param name="referenceValue">The reference value that needs to be contained by the reference field.</param>
    ''' <param name="transaction">The transaction within whose scope the data should be loaded.</param>
    Public Sub New(ByVal table As Table, ByVal referenceFieldName As String, ByVal referenceValue As Guid, ByVal transaction As System.Data.IDbTransaction)
      MyBase.New(DefaultObjects.DBFactory, table.EditView, CType(table.Fields(referenceFieldName), FieldTypes.ReferenceField))
      LoadData(transaction, False, NulledGuid(referenceValue))
    End Sub

    ''' <summary>
    ''' Creates a new DetailTableAccessor for the given table and reference field.
    ''' </summary>
    ''' <param name="tableName">The name of the detail table to access.</param>
    ''' <param name="referenceFieldName">The name of the reference field pointing to the master table.</param>
    Public Sub New(ByVal tableName As String, ByVal referenceFieldName As String)
      ' The table name is looked up twice, once for the EditView and once for the field, both
      ' against the current application description.
      MyBase.New(DefaultObjects.DBFactory, DefaultObjects.ApplicationDescription.Database.Tables(tableName).EditView, CType(DefaultObjects.ApplicationDescription.Database.Tables(tableName).Fields(referenceFieldName), FieldTypes.ReferenceField))
    End Sub

    ''' <summary>
    ''' Creates a new DetailTableAccessor for the given table and reference field for all records in which the reference field contains the given reference value.
    ''' </summary>
    ''' <param name="tableName">The name of the detail table to acess.</param>
    ''' <param name="referenceFieldName">The name of the reference field pointing to the mater table.</param>
    ''' <param name="referenceValue">The reference value that needs to be contained by the reference field.</param>
    Public Sub New(ByVal tableName As String, ByVal referenceFieldName As String, ByVal referenceValue As Guid)
      ' The name-based overloads resolve the table at construction time, so it must already exist
      ' in DefaultObjects.ApplicationDescription.
      MyBase.New(DefaultObjects.DBFactory, DefaultObjects.ApplicationDescription.Database.Tables(tableName).EditView, CType(DefaultObjects.ApplicationDescription.Database.Tables(tableName).Fields(referenceFieldName), FieldTypes.ReferenceField))
      LoadData(False, NulledGuid(referenceValue))
    End Sub

    ''' <summary>
    ''' Creates a new DetailTableAccessor for the given table and reference field for all records in which the reference field contains the given reference value.
    ''' Loading will be done within the given transaction.
    ''' </summary>
    ''' <param name="tableName">The name of the detail table to acess.</param>
    ''' <param name="referenceFieldName">The name of the reference field pointing to the mater table.</param>
    ''' <param name="referenceValue">The reference value that needs to be contained by the reference field.</param>
    ''' <param name="transaction">The transaction within whose scope the data should be loaded.</param>
    Public Sub New(ByVal tableName As String, ByVal referenceFieldName As String, ByVal referenceValue As Guid, ByVal transaction As System.Data.IDbTransaction)
      MyBase.New(DefaultObjects.DBFactory, DefaultObjects.ApplicationDescription.Database.Tables(tableName).EditView, CType(DefaultObjects.ApplicationDescription.Database.Tables(tableName).Fields(referenceFieldName), FieldTypes.ReferenceField))
      LoadData(transaction, False, NulledGuid(referenceValue))
    End Sub
#End Region

  End Class
End Namespace
