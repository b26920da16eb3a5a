' Enumeration of table names from the default application database. It lists only non-system
' tables that have a master form and an edit view the current user may select from. Tables whose
' master form is important come first, in Tables order with plain names. The remaining tables
' follow in friendly-name order, each prefixed with "- ".
Imports System

Namespace FieldTypes

  Public Class TableNameEnumerationField
    Inherits EnumerationField

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
      MyBase.New(name, isNullable)

      ' The entries are built once in the constructor, so they reflect the current user's
      ' permissions at that moment.
      For Each table As Table In DefaultObjects.ApplicationDescription.Database.Tables

        If Not table.IsSystemTable AndAlso
           table.MasterForm IsNot Nothing AndAlso
           table.MasterForm.IsImportant AndAlso
           table.EditView IsNot Nothing AndAlso
           table.EditView.Permissions.GetCurrentUserPermissions()(Operations.SelectFromAllTables) Then
          Me.Entries.Add(table.Name, table.FriendlyName)
        End If

      Next

      For Each table As Table In DefaultObjects.ApplicationDescription.Database.TablesInFriendlyNameOrder()

        If Not table.IsSystemTable AndAlso
           table.MasterForm IsNot Nothing AndAlso
           Not table.MasterForm.IsImportant AndAlso
           table.EditView IsNot Nothing AndAlso
           table.EditView.Permissions.GetCurrentUserPermissions()(Operations.SelectFromAllTables) Then
          Me.Entries.Add(table.Name, "- " & table.FriendlyName)
        End If

      Next
    End Sub

  End Class

End Namespace
