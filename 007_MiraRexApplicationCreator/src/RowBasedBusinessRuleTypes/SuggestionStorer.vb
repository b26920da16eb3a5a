Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowBasedBusinessRuleTypes
  ''' <summary>
  ''' Writes suggestions (rows in a source table, for example from scanning a bar code) into a
  ''' target table. The fields to be copied are detected using <see cref="Field.Name">field
  ''' names</see> (and an optional "tryPostfix" as a suffix for the field name in the source
  ''' field). The rows are aligned using the <see cref="Index.ImportIndex">target table's import
  ''' index</see>.
  ''' </summary>
  ''' <remarks>
  ''' If a row already exists, only empty fields are updated.
  ''' </remarks>
  Public Class SuggestionStorer
    Inherits RowBasedBusinessRuleBase

    Private myTargetTable As Table
    Private mySourceTable As Table
    Private mySourceFields() As Field
    Private myTargetTableFieldsToProcess As TableBoundFieldCollection
    Private myTryPostfix As String

    Private Sub Check(ByVal source As Table, ByVal target As Table, ByVal tryPostfix As String)
      If source Is Nothing Then Throw New ArgumentNullException("source")
      If target Is Nothing Then Throw New ArgumentNullException("target")
      ' Target rows are written with the source save's transaction, so both tables must share the
      ' same parent.
      If source.Parent Is target.Parent = False Then _
        Throw New ArgumentException("source und target müssen zur selben Datenbank gehören.")
      myTargetTable = target
      mySourceTable = source
      myTryPostfix = tryPostfix
      ' Starts empty. An empty list means all target fields are processed; see
      ' InterceptBeforeSave.
      myTargetTableFieldsToProcess = New TableBoundFieldCollection(target)
    End Sub

    Public Sub New(ByVal source As Table, ByVal target As Table)
      Call MyBase.New()
      Call Me.Check(source, target, String.Empty)
    End Sub

    Public Sub New(ByVal source As Table, ByVal target As Table, ByVal tryPostfix As String)
      Call MyBase.New()
      If tryPostfix Is Nothing Then tryPostfix = String.Empty
      Call Me.Check(source, target, tryPostfix)
    End Sub

    Public Overrides Sub InterceptBeforeSave(ByVal args As InterceptionArgs)
      Dim targetAccessor As DataAccessor
      Dim targetRow As DataRow
      ' One slot per import index field, filled in index order for FindRow.
      Dim importKey(myTargetTable.ImportIndex.Fields.Count - 1) As Object
      Dim targetField As Field
      Dim sourceField As Field
      Dim sourceValue As Object
      Dim newRow As Boolean
      Dim targetTableFieldList As IList(Of Field)
      Dim sourceFieldsByTargetField As New Dictionary(Of Field, Field)

      If Me.myTargetTableFieldsToProcess.Count = 0 Then
        targetTableFieldList = myTargetTable.Fields
      Else
        targetTableFieldList = Me.myTargetTableFieldsToProcess
      End If

      ' Rebuilt on every save and parallel by position to targetTableFieldList. A slot stays
      ' Nothing for system fields and for target fields without a matching source field.
      ReDim mySourceFields(targetTableFieldList.Count - 1)
      For count As System.Int32 = 0 To targetTableFieldList.Count - 1
        targetField = targetTableFieldList(count)
        If targetField.IsSystemField = False Then
          sourceField = mySourceTable.Fields(targetField.Name)

          ' The postfix is tried only when no source field has the exact name. For example, target
          ' "Amount" with postfix "Scan" falls back to source field "AmountScan".
          If sourceField Is Nothing And myTryPostfix.Length > 0 Then _
            sourceField = mySourceTable.Fields(targetField.Name & myTryPostfix)

          mySourceFields(count) = sourceField

          ' Every import index field must be a non-system field in the processed list and must
          ' have a matching source field. Otherwise the key lookup below fails on a missing key or
          ' a Nothing reference.
          If myTargetTable.ImportIndex.Fields.Find(targetField) IsNot Nothing Then _
            sourceFieldsByTargetField.Add(targetField, sourceField)
        End If
      Next

      targetAccessor = _
        New DataAccessor(DefaultObjects.DBFactory, myTargetTable.GetByImportKeyView, _
          DataAccessorImportStyle.ImportByImportIndex)

      For Each sourceRow As DataRow In args.ChangedRows
        If sourceRow.RowState = DataRowState.Added Or sourceRow.RowState = DataRowState.Modified _
          Then

          For count As System.Int32 = 0 To importKey.Length - 1
            importKey(count) = sourceRow(sourceFieldsByTargetField(myTargetTable.ImportIndex.Fields(count).Field).Name)
          Next

          ' The lookup runs inside the save's transaction.
          targetRow = targetAccessor.FindRow(args.Transaction, importKey)

          If targetRow Is Nothing Then
            targetRow = targetAccessor.NewRow()
            newRow = True
          Else
            newRow = False
          End If

          For count As System.Int32 = 0 To targetTableFieldList.Count - 1
            targetField = targetTableFieldList(count)
            If targetField.IsSystemField = False And targetField.IsServerDetermined = False Then
              ' A DBNull source value never clears the target field. A non-null source value
              ' overwrites whatever the target row holds.
              If Not mySourceFields(count) Is Nothing Then
                'there is a source field for this target field

                sourceValue = sourceRow(mySourceFields(count).Name)

                If Convert.IsDBNull(sourceValue) = False Then
                  'only write to target table row field if sourceValue is not DBNull
                  targetRow(targetField.Name) = sourceValue
                Else
                  If newRow Then
                    If targetField.IsNullable = False AndAlso _
                      ((TypeOf targetField Is DefaultableField) = False OrElse _
                      CType(targetField, DefaultableField).HasDefault() = False) Then
                      'this is a new row and the field is not nullable and has no default
                      'value. Adding the row will fail -> do not add it!

                      newRow = False
                      ' Stops copying the remaining fields and clears newRow, so this source row
                      ' produces no target row.
                      Exit For
                    End If
                  End If
                End If
              End If
            End If
          Next

          ' NewRow only creates a detached row. It is saved only once it is added here.
          If newRow Then targetAccessor.Data.Tables(0).Rows.Add(targetRow)
        End If
      Next

      ' Skips the save when nothing changed, and marks the target table as modified only when it
      ' was actually written.
      If targetAccessor.Data.HasChanges() Then
        targetAccessor.SaveData(args.Transaction)
        args.Accessor.TablesModifiedByBusinessRules.Include(myTargetTable)
      End If
    End Sub

    Public ReadOnly Property TargetTableFieldsToProcess() As TableBoundFieldCollection
      Get
        Return myTargetTableFieldsToProcess
      End Get
    End Property
  End Class
End Namespace
