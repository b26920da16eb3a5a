Namespace DataAccessorTypes
  ''' <summary>
  ''' A TableAccessor allows you to access data in a table. It reads the data from the database's EditView.
  ''' </summary>
  Public Class TableAccessor
    Inherits DataAccessor

#Region "Constructor"
    ''' <summary>
    ''' Creates a new TableAccessor for the given table.
    ''' </summary>
    ''' <param name="table">The table to access.</param>
    Public Sub New(ByVal table As Table)
      ' Unlike the other accessors here, these constructors pass no factory, leaving the choice of
      ' factory to the base constructor.
      MyBase.New(table)
    End Sub

    ''' <summary>
    ''' Creates a new TableAccessor for the table with the given name.
    ''' </summary>
    ''' <param name="tableName">The name of the table to access.</param>
    Public Sub New(ByVal tableName As String)
      MyBase.New(tableName)
    End Sub
#End Region

  End Class

End Namespace
