' Moves a field from a master table into one of its detail tables. The callback inserts the clone
' directly after the detail table's reference field to the master, then copies the master values
' down to the detail rows. Omitting the new name keeps the original one.
Namespace UpdateActions
  Public Class MoveFieldFromMasterTableToDetailTable
    Inherits MoveFieldBetweenTablesBase

    Private Shared Sub AddFieldAndCopyData(ByVal args As MoveFieldBetweenTablesSubActionArgs)
      ' FindReferenceField locates the detail field that points at the source field's table, and
      ' this field serves as the anchor for the insert position.
      args.SubActions.Add(New AddField(args.TargetTable.FindReferenceField(args.FieldToMove.Parent), args.TargetField, AddField.AddLocation.AfterExistingField))
      args.SubActions.Add(New CopyFieldDataFromMasterToDetail(args.FieldToMove, args.TargetField))
    End Sub

    Public Sub New(ByVal fieldInMasterTable As Field, ByVal targetDetailTable As Table, ByVal targetFieldNullable As Boolean, ByVal indexHandling As MoveFieldBetweenTablesIndexHandlingOption, ByVal removeFieldToMove As Boolean, ByVal newFieldName As String)
      MyBase.New(fieldInMasterTable, targetDetailTable, targetFieldNullable, indexHandling, removeFieldToMove, newFieldName, AddressOf AddFieldAndCopyData)
    End Sub

    Public Sub New(ByVal fieldInMasterTable As Field, ByVal targetDetailTable As Table, ByVal targetFieldNullable As Boolean, ByVal indexHandling As MoveFieldBetweenTablesIndexHandlingOption, ByVal removeFieldToMove As Boolean)
      MyBase.New(fieldInMasterTable, targetDetailTable, targetFieldNullable, indexHandling, removeFieldToMove, Nothing, AddressOf AddFieldAndCopyData)
    End Sub

  End Class

End Namespace
