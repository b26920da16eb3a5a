Namespace UpdateActions
  ''' <summary>
  ''' Removes non-unique single field indexes on fields that already lead a multi-field index. Duplicates may occur with overlapping drop of an index and creation of a new one.
  ''' </summary>
  Public Class RemoveSuperfluousSingleFieldIndexes
    Inherits RecursiveUpdateActionBase


#Region "Create"

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    Public Sub New(ByVal table As Table)
      MyBase.New(table.Parent.Parent)

      Dim indexesToRemove As New List(Of Index)

      ' A non-unique single-field index whose field and ordering match the leading field of a
      ' multi-field index is dropped. Unique ones are kept because they enforce a constraint.
      For Each index In table.Indexes
        If index.Fields.Count > 1 Then
          Dim firstIndexField As IndexField = index.Fields(0)

          For Each otherIndex In table.Indexes
            If otherIndex.Fields.Count = 1 And (Not otherIndex.Unique) Then
              Dim otherIndexField As IndexField = otherIndex.Fields(0)

              If firstIndexField.Field Is otherIndexField.Field AndAlso firstIndexField.Ordering = otherIndexField.Ordering Then
                ' A non-unique single field index on the leading field of a multi-field index is superfluous
                indexesToRemove.Add(otherIndex)
              End If
            End If
          Next
        End If
      Next

      ' The same index is listed once per multi-field index that leads with its field.
      For Each index In indexesToRemove
        SubActions.Add(New RemoveIndex(index))
      Next
    End Sub

#End Region

  End Class

End Namespace
