' For each index containing the old field, builds a copy with the replacement at the same
' positions, keeping field orderings and uniqueness, and queues a ReplaceIndex sub-action. The
' table's views are reset once all indexes are handled.
Namespace UpdateActions
  ''' <summary>
  ''' Replaces all indexes referencing a field with indexes referencing another field.
  ''' </summary>
  Public Class ReplaceFieldInIndexes
    Inherits RecursiveUpdateActionBase


#Region "Create"

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    Public Sub New(ByVal fieldToReplace As Field, ByVal replacingField As Field)
      MyBase.New(fieldToReplace.Parent.Parent.Parent)

      If fieldToReplace Is Nothing Then Throw New ArgumentNullException("fieldToReplace")
      If replacingField Is Nothing Then Throw New ArgumentNullException("replacingField")
      If fieldToReplace Is replacingField Then Throw New ArgumentException("A field cannot be replace itself.")
      If fieldToReplace.Parent IsNot replacingField.Parent Then Throw New ArgumentException("Both fields must belong to the same table.")

      Dim reindexed As Boolean
      ' Each pass stops at the first matching index, so the scan restarts over the index list
      ' after every replacement. The loop ends when a full pass finds no index containing the old
      ' field.
      Do
        reindexed = True
        For Each index In fieldToReplace.Parent.Indexes
          If index.Contains(fieldToReplace) Then
            Dim newIndex As New Index(fieldToReplace.Parent)

            For Each indexField In index.Fields
              Dim fieldAtindex As Field
              If indexField.Field Is fieldToReplace Then
                fieldAtindex = replacingField
              Else
                fieldAtindex = indexField.Field
              End If
              newIndex.Fields.Add(fieldAtindex, indexField.Ordering)
            Next
            newIndex.Unique = index.Unique

            SubActions.Add(New ReplaceIndex(index, newIndex, Me.CommandTimeoutSeconds, True))

            reindexed = False
            Exit For
          End If
        Next
      Loop While Not reindexed

      fieldToReplace.Parent.ResetViews()
    End Sub

#End Region

  End Class

End Namespace
