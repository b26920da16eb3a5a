' Shared base for moving a field into another table. The derived class passes its add-and-copy
' routine as a delegate into the protected constructor, and NewInternal invokes it with the shared
' sub-action list and a clone of the source field. NewInternal then appends the index, nullability
' and removal sub-actions. Because sub-actions run in the order they are added, the clone exists
' in the target table before any index, validator or NOT NULL change refers to it, and the source
' field is removed last.
Imports MiraRex.Utilities.TextHandling.Convenience
Imports Microsoft.VisualBasic
Imports MiraRex.Utilities.Collections

Namespace UpdateActions
  Public MustInherit Class MoveFieldBetweenTablesBase
    Inherits RecursiveUpdateActionBase

    ''' <summary>
    ''' The callback receives the sub-action list, the source field, the target table and the
    ''' prepared clone. It is expected to queue adding the clone to the target and copying the data
    ''' into it.
    ''' </summary>
    Public Delegate Sub AddFieldAndCopyDataSubActions(ByVal args As MoveFieldBetweenTablesSubActionArgs)

#Region "Create"

    Private Sub NewInternal(ByVal fieldToMove As Field, ByVal targetTable As Table, ByVal targetFieldNullable As Boolean, ByVal indexHandling As MoveFieldBetweenTablesIndexHandlingOption, ByVal removeFieldToMove As Boolean, ByVal newFieldName As String, ByVal addFieldAndCopyData As AddFieldAndCopyDataSubActions)
      If fieldToMove Is Nothing Then Throw New ArgumentNullException("fieldToMove")
      If targetTable Is Nothing Then Throw New ArgumentNullException("targetTable")
      If addFieldAndCopyData Is Nothing Then Throw New ArgumentNullException("addFieldAndCopyData")

      ' The clone becomes the target field. It is renamed here, before the callback runs, so the
      ' add step already uses the new name.
      myTargetField = fieldToMove.Clone(True)

      If Not String.IsNullOrEmpty(newFieldName) Then
        myTargetField.Name = newFieldName
      End If

      addFieldAndCopyData.Invoke(New MoveFieldBetweenTablesSubActionArgs(SubActions, fieldToMove, targetTable, myTargetField))

      ' Strict cloning copies the source's single-field index together with its uniqueness.
      ' Tolerant cloning makes the index non-unique and, if the source index was unique, enforces
      ' uniqueness through an aborting row validator instead. No index is created when the source
      ' has no single-field index.
      Select Case indexHandling
        Case MoveFieldBetweenTablesIndexHandlingOption.CloneSingleFieldIndexStrictly
          Dim originalSingleFieldIndex As Index = fieldToMove.Parent.Indexes.Find(fieldToMove)
          If Not originalSingleFieldIndex Is Nothing Then AddIndex(myTargetField, originalSingleFieldIndex.Unique)

        Case MoveFieldBetweenTablesIndexHandlingOption.CloneSingleFieldIndexTolerateNulls
          Dim originalSingleFieldIndex As Index = fieldToMove.Parent.Indexes.Find(fieldToMove)
          If Not originalSingleFieldIndex Is Nothing Then
            AddIndex(myTargetField, False)
            If originalSingleFieldIndex.Unique Then
              SubActions.Add(New AddRowValidator(targetTable, New RowValidatorTypes.SimilarRowExistsRowValidator(New Field() {myTargetField}, RowValidatorAction.Abort)))
            End If
          End If

        Case MoveFieldBetweenTablesIndexHandlingOption.NoIndex
          ' Do nothing

        Case MoveFieldBetweenTablesIndexHandlingOption.NonUniqueIndex
          AddIndex(myTargetField, False)

        Case MoveFieldBetweenTablesIndexHandlingOption.NonUniqueIndexWithUniquenessRowValidator
          AddIndex(myTargetField, False)
          SubActions.Add(New AddRowValidator(targetTable, New RowValidatorTypes.SimilarRowExistsRowValidator(New Field() {myTargetField}, RowValidatorAction.Abort)))

        Case MoveFieldBetweenTablesIndexHandlingOption.UniqueIndex
          AddIndex(myTargetField, True)

        Case Else
          Throw New NotSupportedException("Unsupported indexHandling: " & indexHandling.ToString)
      End Select

      ' The NOT NULL change is queued after the add-and-copy steps, so it applies only once data
      ' has been copied into the column.
      If Not targetFieldNullable Then
        SubActions.Add(New ChangeFieldNullability(myTargetField, False))
      End If

      If removeFieldToMove Then
        SubActions.Add(New RemoveField(fieldToMove))
      End If
    End Sub

    ''' <summary>
    ''' Builds a one-field ascending index on the target field's table and queues it as an AddIndex
    ''' sub-action.
    ''' </summary>
    Private Sub AddIndex(ByVal targetField As Field, ByVal unique As Boolean)
      Dim newIndex As New Index(targetField.Parent)

      newIndex.Fields.Add(targetField, IndexField.IndexFieldOrdering.Ascending)
      newIndex.Unique = unique

      SubActions.Add(New AddIndex(newIndex))
    End Sub


    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    Protected Sub New(ByVal fieldToMove As Field, ByVal targetTable As Table, ByVal targetFieldNullable As Boolean, ByVal indexHandling As MoveFieldBetweenTablesIndexHandlingOption, ByVal removeFieldToMove As Boolean, ByVal newFieldName As String, ByVal addFieldAndCopyData As AddFieldAndCopyDataSubActions)
      MyBase.New(fieldToMove.Parent.Parent.Parent)

      NewInternal(fieldToMove, targetTable, targetFieldNullable, indexHandling, removeFieldToMove, newFieldName, addFieldAndCopyData)
    End Sub


#End Region

    Private myTargetField As Field
    Public ReadOnly Property TargetField As Field
      Get
        Return Me.myTargetField
      End Get
    End Property

  End Class

End Namespace
