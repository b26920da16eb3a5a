' Fills an enumeration with table names at construction time. Only tables that are not system
' tables, that have a master form and an edit view, and that the current user may select from are
' included.
Namespace FieldTypes

  ''' <summary>
  '''   Represents an enumeration field for existing tables.
  ''' </summary>
  ''' <remarks>
  '''   <para>
  '''     The <see cref="TableNameEnumerationField" /> class provides the
  '''     <see cref="EnumerationField.EntryValue" />s for all tables that
  '''     currently exist.
  '''   </para>
  ''' </remarks>
  ''' 
  Public Class TableNameEnumerationField

    Inherits EnumerationField


    ''' <exclude />
    '''
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)

      MyBase.New(name, isNullable)

      ' The first pass keeps the database's own table order and adds only the tables whose master
      ' form is marked important.
      For Each existingTable As Table In DefaultObjects.ApplicationDescription.Database.Tables
        If Not existingTable.IsSystemTable AndAlso existingTable.MasterForm IsNot Nothing AndAlso
            existingTable.MasterForm.IsImportant AndAlso
            (existingTable.EditView IsNot Nothing) AndAlso
            existingTable.EditView.Permissions.GetCurrentUserPermissions()(Operations.SelectFromAllTables) Then
          Entries.Add(existingTable.Name, existingTable.FriendlyName)
        End If
      Next

      ' The second pass adds the remaining tables in friendly-name order, each prefixed with a
      ' dash, so they follow the important tables.
      For Each existingTable As Table In DefaultObjects.ApplicationDescription.Database.TablesInFriendlyNameOrder()
        If Not existingTable.IsSystemTable AndAlso
            existingTable.MasterForm IsNot Nothing AndAlso Not existingTable.MasterForm.IsImportant AndAlso
            (existingTable.EditView IsNot Nothing) AndAlso
            existingTable.EditView.Permissions.GetCurrentUserPermissions()(Operations.SelectFromAllTables) Then
          Entries.Add(existingTable.Name, "- " & existingTable.FriendlyName)
        End If
      Next

    End Sub

  End Class

End Namespace
