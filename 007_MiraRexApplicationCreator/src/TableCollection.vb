''' <summary>
''' Table collection bound to a DatabaseDefinition parent; the constructor only passes both
''' arguments to the base class.
''' </summary>
Public Class TableCollection
  Inherits DatabaseBoundCollection(Of Table)

#Region "Initialization"

  Public Sub New(checkChanges As Boolean, parent As DatabaseDefinition)
    MyBase.New(checkChanges, parent)
  End Sub

#End Region

#Region "Public Functions"

  ''' <summary>Adds the <see cref="Table"/> with the given name to this collection.</summary>
  ''' <returns>The <see cref="Table"/>.</returns>
  ''' <remarks>The table is created programmatically and added (Add).</remarks>
  Public Overloads Function Add(tableName As String) As Table
    ' The new Table is handed to the inherited Add, and whatever that returns is returned to the
    ' caller.
    Return MyBase.Add(New Table(tableName))
  End Function

  ''' <summary>Invalidates the cache of dynamic fields for all tables.</summary>
  Public Sub InvalidateDynamicFieldCaches()
    For Each Table As Table In Me
      Table.InvalidateDynamicFieldCaches()
    Next
  End Sub

  ''' <summary>Determines all fields that contain values that can vary from request to request, e.g. from user to user ("dynamic fields").</summary>
  ''' <param name="transaction">The transaction to use for database access, can be null.</param>
  Public Sub RefreshDynamicFields(transaction As IDbTransaction)
    ' Tables are refreshed one by one in collection order, and the same transaction, possibly
    ' Nothing, is passed to each. An exception from one table stops the loop and leaves the
    ' later tables unrefreshed.
    For Each Table As Table In Me
      Table.RefreshDynamicFields(transaction)
    Next
  End Sub

#End Region

End Class
