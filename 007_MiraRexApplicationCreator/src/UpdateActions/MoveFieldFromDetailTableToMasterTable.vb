' Moves a field from a detail table into its master table. It hands the base class a callback that
' appends the clone to the master table and copies the detail values into it. The two constructors
' differ only in the new name: passing Nothing keeps the original field name.
Namespace UpdateActions
  Public Class MoveFieldFromDetailTableToMasterTable
    Inherits MoveFieldBetweenTablesBase

    Private Shared Sub AddFieldAndCopyData(ByVal args As MoveFieldBetweenTablesSubActionArgs)
      args.SubActions.Add(New AddField(args.TargetTable, args.TargetField))
      args.SubActions.Add(New CopyFieldDataFromDetailToMaster(args.TargetField, args.FieldToMove))
    End Sub
    Public Sub New(ByVal fieldInDetailTable As Field, ByVal targetMasterTable As Table, ByVal targetFieldNullable As Boolean, ByVal indexHandling As MoveFieldBetweenTablesIndexHandlingOption, ByVal removeFieldToMove As Boolean, ByVal newFieldName As String)
      MyBase.New(fieldInDetailTable, targetMasterTable, targetFieldNullable, indexHandling, removeFieldToMove, newFieldName, AddressOf AddFieldAndCopyData)
    End Sub
    Public Sub New(ByVal fieldInDetailTable As Field, ByVal targetMasterTable As Table, ByVal targetFieldNullable As Boolean, ByVal indexHandling As MoveFieldBetweenTablesIndexHandlingOption, ByVal removeFieldToMove As Boolean)
      MyBase.New(fieldInDetailTable, targetMasterTable, targetFieldNullable, indexHandling, removeFieldToMove, Nothing, AddressOf AddFieldAndCopyData)
    End Sub

  End Class

End Namespace
