' Moves a numeric field from a detail table to its master table, storing in each master row the
' sum of the moved field over that master's detail rows. NewInternal works out the master table
' and the detail-to-master reference from whichever one the constructor received, and validates
' them. It then queues three sub-actions: add the cloned field to the master (at the end, or next
' to an existing field), fill it with per-master sums, and remove the detail field.
Imports MiraRex.Utilities.TextHandling.Convenience
Imports SqlScriptCreator = MiraRex.ApplicationCreator.SqlServer.SqlScriptCreator
Imports MiraRex.Utilities.Collections

Namespace UpdateActions
  Public Class MoveNumericFieldAndSumDataFromDetailTableToMasterTable
    Inherits RecursiveUpdateActionBase

#Region "Create"

    Private Sub NewInternal(ByVal fieldToMove As NumericField, ByVal targetTable As Table, ByVal referenceField As FieldTypes.ReferenceField, ByVal existingField As Field, ByVal location As AddField.AddLocation)
      If fieldToMove Is Nothing Then Throw New ArgumentNullException("fieldToMove")
      If fieldToMove.Parent Is Nothing Then Throw New ArgumentException("fieldToMove  must belong to a table.", "fieldToMove")

      ' Exactly one of targetTable and referenceField is expected. Given a table, the reference is
      ' looked up in the detail table; given a reference, the table is taken from it.
      If referenceField Is Nothing Then
        If targetTable Is Nothing Then Throw New ArgumentNullException("targetTable")

        referenceField = fieldToMove.Parent.FindReferenceField(targetTable)
      Else
        If Not targetTable Is Nothing Then Throw New ArgumentException("Only one of referenceField and targetTablemust be given.")
      End If
      If Not referenceField Is Nothing Then targetTable = referenceField.MasterTable
      ' A failed lookup also ends up here, so a detail table with no reference to the target table
      ' is rejected.
      If referenceField Is Nothing Then Throw New ArgumentNullException("referenceField")
      If referenceField.Parent IsNot fieldToMove.Parent Then Throw New ArgumentException("referenceField must belong to the same table as fieldToMove", "referenceField")
      If Not existingField Is Nothing Then
        If existingField.Parent IsNot referenceField.MasterTable Then Throw New ArgumentException("existingField must belong to the master table referenced by referenceField", "existingField")
      End If

      If referenceField.MasterTable IsNot targetTable Then Throw New ArgumentException("referenceField must refer targetTable", "targetTable")

      targetTable = referenceField.MasterTable
      myTargetField = DirectCast(fieldToMove.Clone(True), NumericField)

      If existingField Is Nothing Then
        SubActions.Add(New AddField(targetTable, myTargetField))
      Else
        SubActions.Add(New AddField(existingField, myTargetField, location))
      End If

      ' COALESCE gives 0 rather than NULL for masters that have no detail rows. For example,
      ' detail rows 5 and 7 for master 1 and none for master 2 give 12 and 0. Master rows are
      ' matched through their ID column.
      SubActions.Add(New DirectSql(fieldToMove.Parent.Parent.Parent, String.Format("UPDATE {0} SET {1} = (SELECT COALESCE(SUM({2}), 0) FROM {3} WHERE {4} = {0}.{5});", SqlScriptCreator.GetNativeTableName(targetTable), SqlScriptCreator.GetFieldName(myTargetField, False, True), SqlScriptCreator.GetFieldName(fieldToMove, False, True), SqlScriptCreator.GetNativeTableName(fieldToMove.Parent), SqlScriptCreator.GetFieldName(referenceField, False, True), "ID")))

      ' Removal comes last so the UPDATE above can still read the detail values.
      SubActions.Add(New RemoveField(fieldToMove))
    End Sub

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    Public Sub New(ByVal fieldToMove As NumericField, ByVal targetTable As Table)
      MyBase.New(fieldToMove.Parent.Parent.Parent)

      ' Without an existing field, the location argument is ignored, because NewInternal then adds
      ' the field to the table directly.
      NewInternal(fieldToMove, targetTable, Nothing, Nothing, AddField.AddLocation.AfterExistingField)
    End Sub

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    Public Sub New(ByVal fieldToMove As NumericField, ByVal referenceField As FieldTypes.ReferenceField)
      MyBase.New(fieldToMove.Parent.Parent.Parent)

      NewInternal(fieldToMove, Nothing, referenceField, Nothing, AddField.AddLocation.AfterExistingField)
    End Sub

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    Public Sub New(ByVal fieldToMove As NumericField, ByVal targetTable As Table, ByVal existingField As Field, ByVal location As AddField.AddLocation)
      MyBase.New(fieldToMove.Parent.Parent.Parent)

      NewInternal(fieldToMove, targetTable, Nothing, existingField, location)
    End Sub

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    Public Sub New(ByVal fieldToMove As NumericField, ByVal referenceField As FieldTypes.ReferenceField, ByVal existingField As Field, ByVal location As AddField.AddLocation)
      MyBase.New(fieldToMove.Parent.Parent.Parent)

      NewInternal(fieldToMove, Nothing, referenceField, existingField, location)
    End Sub

#End Region

    Private myTargetField As NumericField
    Public ReadOnly Property TargetField As NumericField
      Get
        Return Me.myTargetField
      End Get
    End Property


  End Class

End Namespace
