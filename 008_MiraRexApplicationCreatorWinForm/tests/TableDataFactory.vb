Imports System.Data.Common
Imports MiraRex.ApplicationCreator.AdHocAnalysis
Imports MiraRex.ApplicationCreator.FieldTypes

''' <summary>
''' The program's SQL Server factory, except that the views' and the searches' adapters fill from ADO.NET DataTables
''' of the test (keyed by table name) instead of a server; their commands are the factory's own.
''' </summary>
Public Class TableDataFactory
  Implements IDBFactory

  ''' <summary>
  ''' The test fills this before starting, keyed by table name; any view whose table has no entry
  ''' makes Adapter throw KeyNotFoundException.
  ''' </summary>
  Public ReadOnly Tables As New Dictionary(Of String, DataTable)
  ''' <summary>
  ''' Builds the real SQL Server adapters whose commands and mappings are reused; only Fill on the
  ''' wrapped adapters avoids the server.
  ''' </summary>
  Private ReadOnly myServer As New MiraRex.ApplicationCreator.SqlServer.SqlFactory(New ConstantConnectionStringGetter(Program.ConnectionString))

  ''' <summary>
  ''' Inherits DataAdapter to use its protected Fill overload that reads from an IDataReader, and
  ''' implements IDbDataAdapter so callers still find the command properties.
  ''' </summary>
  Private Class TableAdapter
    Inherits DataAdapter
    Implements IDbDataAdapter
    Private ReadOnly mySource As DataTable
    Private ReadOnly myDetailReferenceField As ReferenceField
    Public Sub New(ByVal source As DataTable, ByVal server As IDbDataAdapter, ByVal detailReferenceField As ReferenceField)
      mySource = source
      myDetailReferenceField = detailReferenceField
      ' The factory's own commands are kept, so code that reads SelectCommand's parameters or
      ' updates through the adapter sees the same commands the SQL adapter built.
      SelectCommand = server.SelectCommand
      InsertCommand = server.InsertCommand
      UpdateCommand = server.UpdateCommand
      DeleteCommand = server.DeleteCommand
      ' Copying the mappings makes the filled DataSet table get the same name as with the server
      ' adapter.
      For Each mapping As DataTableMapping In CType(server, DataAdapter).TableMappings
        TableMappings.Add(mapping.SourceTable, mapping.DataSetTable)
      Next
    End Sub
    Public Overrides Function Fill(ByVal dataSet As DataSet) As Integer
      Dim rows As DataTable = mySource
      ' A detail view's adapter reads the rows of the parent key that its select command is given.
      If myDetailReferenceField IsNot Nothing Then
        ' Clone copies only the schema; ImportRow then copies each matching row into it.
        rows = mySource.Clone()
        ' The first select parameter is taken as the parent key, and its value is quoted. For
        ' example, field "Owner" with value 7 gives the filter "Owner = '7'".
        For Each row As DataRow In mySource.Select(String.Format("{0} = '{1}'", myDetailReferenceField.Name, CType(SelectCommand.Parameters(0), IDataParameter).Value))
          rows.ImportRow(row)
        Next
      End If
      ' "Table" is the default source name the copied mappings translate, and maxRecords 0 means
      ' all rows; the return value is the count of rows added.
      Return Fill(dataSet, "Table", rows.CreateDataReader(), 0, 0)
    End Function
    Public Property SelectCommand As IDbCommand Implements IDbDataAdapter.SelectCommand
    Public Property InsertCommand As IDbCommand Implements IDbDataAdapter.InsertCommand
    Public Property UpdateCommand As IDbCommand Implements IDbDataAdapter.UpdateCommand
    Public Property DeleteCommand As IDbCommand Implements IDbDataAdapter.DeleteCommand
  End Class

  Private Function Adapter(ByVal view As View, ByVal server As IDbDataAdapter, Optional ByVal detailReferenceField As ReferenceField = Nothing) As IDbDataAdapter
    Return New TableAdapter(Tables(view.FirstViewTable.Table.Name), server, detailReferenceField)
  End Function

  ''' <summary>
  ''' A plain view adapter gets no reference field, so it returns every row of the table.
  ''' </summary>
  Public Function CreateDataAdapter(ByVal view As View, ByVal connection As IDbConnection, ByVal useImport As Boolean) As IDbDataAdapter Implements IDBFactory.CreateDataAdapter
    Return Adapter(view, myServer.CreateDataAdapter(view, connection, useImport))
  End Function

  ''' <summary>
  ''' Passing the reference field makes Fill keep only the rows of the parent key.
  ''' </summary>
  Public Function CreateDataAdapter(ByVal view As View, ByVal connection As IDbConnection, ByVal detailReferenceField As ReferenceField) As IDbDataAdapter Implements IDBFactory.CreateDataAdapter
    Return Adapter(view, myServer.CreateDataAdapter(view, connection, detailReferenceField), detailReferenceField)
  End Function

  ''' <summary>
  ''' Connections, commands, procedures, queries and the database realizer come straight from the
  ''' SQL factory and still use its connection string.
  ''' </summary>
  Public Function CreateConnection() As IDbConnection Implements IDBFactory.CreateConnection
    Return myServer.CreateConnection()
  End Function

  Public Function CreateCommand() As IDbCommand Implements IDBFactory.CreateCommand
    Return myServer.CreateCommand()
  End Function

  ''' <summary>
  ''' This search overload returns the server adapter unwrapped, so filling it needs the server.
  ''' </summary>
  Public Function CreateDataAdapter(ByVal criteria As SearchCriteriaCollection, ByVal connection As IDbConnection) As IDbDataAdapter Implements IDBFactory.CreateDataAdapter
    Return myServer.CreateDataAdapter(criteria, connection)
  End Function

  Public Function CreateDataAdapter(ByVal criteria As SearchCriteriaCollection, ByVal connection As IDbConnection, ByVal fieldsToReturn() As ViewField) As IDbDataAdapter Implements IDBFactory.CreateDataAdapter
    ' Fill ignores the criteria, so a search with these fields returns every row of the find
    ' view's table.
    Return Adapter(criteria.FindView, myServer.CreateDataAdapter(criteria, connection, fieldsToReturn))
  End Function

  Public Function CreateDataAdapter(ByVal procedure As Procedure, ByVal connection As IDbConnection) As IDbDataAdapter Implements IDBFactory.CreateDataAdapter
    Return myServer.CreateDataAdapter(procedure, connection)
  End Function

  Public Function CreateDataAdapter(ByVal query As QueryDefinition, ByVal allowCustomPrecedingOrderByExpression As Boolean) As IDbDataAdapter Implements IDBFactory.CreateDataAdapter
    Return myServer.CreateDataAdapter(query, allowCustomPrecedingOrderByExpression)
  End Function

  Public Function CreateDatabaseRealizer() As IDatabaseRealizer Implements IDBFactory.CreateDatabaseRealizer
    Return myServer.CreateDatabaseRealizer()
  End Function

  Public Function IsUserException(ByVal ex As Exception, ByRef userFriendlyMessage As String) As Boolean Implements IDBFactory.IsUserException
    Return myServer.IsUserException(ex, userFriendlyMessage)
  End Function

  Public Function GetParameterName(ByVal restriction As ArbitraryRestriction) As String Implements IDBFactory.GetParameterName
    Return myServer.GetParameterName(restriction)
  End Function

End Class
