' Three row-based business rules hook into a table's save through InterceptBeforeSave and
' InterceptAfterSave overrides. RowChangeLogger inspects each changed row before the save and
' stores its change type and differing field values in a list on the instance. After the save it
' writes one log row, an optional link row and field-value rows through DataAccessor instances in
' the same transaction. SettingBooleanFieldResetsFieldInOtherRows does all its work before the
' save. TouchLastRecentlyUsedRow, like the logger, keeps rows on the instance between its
' before-save and after-save calls, so both rely on those two calls coming in that order.
Imports MiraRex.ApplicationCreator.TableTypes
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.DataAccessorTypes

Namespace RowBasedBusinessRuleTypes

  ''' <summary>
  ''' Business rule logging inserted, updated and deleted rows of a table together with their changed field values.
  ''' </summary>
  Public Class RowChangeLogger
    Inherits RowBasedBusinessRuleBase

    ''' <summary>
    ''' The log table; it also supplies the logging switch, the fields of the log row and the
    ''' FieldValueTable for per-field values.
    ''' </summary>
    Public ReadOnly Property MasterTable As RowChangeLogTable

    ''' <summary>
    ''' Optional; when Nothing every changed row is tested against LogAll.
    ''' </summary>
    Public ReadOnly Property Filter As IRowChangeLogFilter

    ''' <summary>
    ''' One timestamp taken at the start of InterceptBeforeSave and written to every log row of that
    ''' save.
    ''' </summary>
    Private myChangeTime As DateTime
    ''' <summary>
    ''' Filled by InterceptBeforeSave and consumed, then cleared, by InterceptAfterSave; the state
    ''' lives on the instance between the two calls.
    ''' </summary>
    Private myLogInfos As New List(Of LogInfo)

    ''' <summary>
    ''' masterTable and linkTable are required; filter may be Nothing.
    ''' </summary>
    Friend Sub New(ByVal masterTable As RowChangeLogTable, ByVal linkTable As RowChangeLogLinkTable, ByVal filter As IRowChangeLogFilter)
      MyBase.New()
      If masterTable Is Nothing Then Throw New ArgumentNullException("masterTable")
      If linkTable Is Nothing Then Throw New ArgumentNullException("linkTable")
      Me._MasterTable = masterTable
      Me._LinkTable = linkTable
      Me._Filter = filter
    End Sub

    Public ReadOnly Property LinkTable As RowChangeLogLinkTable

    ''' <summary>
    ''' Runs before the save so the Original version of modified and deleted rows can still be read
    ''' and formatted.
    ''' </summary>
    Public Overrides Sub InterceptBeforeSave(ByVal args As InterceptionArgs)
      If args Is Nothing Then Throw New ArgumentNullException("args")
      Dim reasons As RowChangeLogReasons

      If Me.MasterTable.RowChangeLoggingEnabled Then
        myChangeTime = DateTime.Now
        myLogInfos.Clear()

        For Each row As DataRow In args.ChangedRows
          If Me.Filter Is Nothing Then
            reasons = RowChangeLogReasons.LogAll
          Else
            ' The filter returns a flag combination per row; each change kind below is logged only
            ' if its flag is set.
            reasons = Me.Filter.ShallLog(args, row)
          End If

          ' Rows in any other state, such as Unchanged, produce no entry.
          Select Case row.RowState
            Case DataRowState.Added
              ' Inserts keep only the row reference, so no field-value rows are written for them
              ' later.
              If (reasons And RowChangeLogReasons.LogInsert) <> 0 Then myLogInfos.Add(New LogInfo With {.ChangeType = RowChangeTypeFieldValue.Insert, .AddedOrUpdatedRow = row})

            Case DataRowState.Modified
              If (reasons And RowChangeLogReasons.LogUpdate) <> 0 Then
                Dim info As New LogInfo
                info.ChangeType = RowChangeTypeFieldValue.Update
                info.AddedOrUpdatedRow = row
                ' The same index i addresses both the DataRow column and Fields(i), so this relies
                ' on column order matching field order.
                For i As Integer = 0 To args.TableToSave.Fields.Count - 1
                  Dim oldValue As Object = row(i, DataRowVersion.Original)
                  Dim newValue As Object = row(i)
                  Dim fld As Field = args.TableToSave.Fields(i)
                  ' System fields are skipped and only fields whose original and current values
                  ' differ are recorded; an update with no such field still gets an entry, which
                  ' InterceptAfterSave then skips.
                  If Not fld.IsSystemField AndAlso Not Field.AreValuesEqual(oldValue, newValue) Then
                    info.FieldValueInfos.Add(New FieldValueInfo With {
                      .FieldIndex = i,
                      .OldValue = oldValue,
                      .OldValueText = fld.FormatValue(args.Transaction, True, oldValue),
                      .NewValue = newValue,
                      .NewValueText = fld.FormatValue(args.Transaction, True, newValue)})
                  End If
                Next
                myLogInfos.Add(info)
              End If

            Case DataRowState.Deleted
              If (reasons And RowChangeLogReasons.LogDelete) <> 0 Then
                Dim info As New LogInfo
                info.ChangeType = RowChangeTypeFieldValue.Delete
                ' A deleted DataRow has no current version, so the ID must be read from the
                ' Original version.
                info.DeletedRowId = CType(row("ID", DataRowVersion.Original), Guid)
                ' The description is fetched now, by ID, while the row can still be described.
                info.DeletedRowDescription = args.TableToSave.RowDescription(args.Transaction, info.DeletedRowId, True)
                For i As Integer = 0 To args.TableToSave.Fields.Count - 1
                  Dim fld As Field = args.TableToSave.Fields(i)
                  ' For a delete the primary key plus every non-system field is recorded, with its
                  ' original value, DBNull as new value and empty new text.
                  If fld Is args.TableToSave.PrimaryKeyField OrElse Not fld.IsSystemField Then
                    info.FieldValueInfos.Add(New FieldValueInfo With {
                      .FieldIndex = i,
                      .OldValue = row(i, DataRowVersion.Original),
                      .OldValueText = fld.FormatValue(args.Transaction, True, row(i, DataRowVersion.Original)),
                      .NewValue = DBNull.Value,
                      .NewValueText = String.Empty})
                  End If
                Next
                myLogInfos.Add(info)
              End If
          End Select
        Next
      End If
    End Sub

    Public Overrides Sub InterceptAfterSave(ByVal args As InterceptionArgs)
      If args Is Nothing Then Throw New ArgumentNullException("args")

      ' Nothing is written if logging is off or no entry was collected.
      If Me.MasterTable.RowChangeLoggingEnabled AndAlso myLogInfos.Count > 0 Then
        Dim logAccessor As New DataAccessor(Me.MasterTable)
        Dim linkAccessor As New DataAccessor(Me.LinkTable)
        Dim valueAccessor As New DataAccessor(Me.MasterTable.FieldValueTable)

        For Each info As LogInfo In myLogInfos
          ' Inserts and deletes are always written; updates only when at least one field value
          ' changed.
          If info.ChangeType <> RowChangeTypeFieldValue.Update OrElse info.FieldValueInfos.Count > 0 Then
            Dim logRow As DataRow = logAccessor.AddNewRow()
            logRow(Me.MasterTable.ChangeTimeField.Name) = myChangeTime
            logRow(Me.MasterTable.ChangeTypeField.Name) = info.ChangeType
            ' The logged table name comes from the table that the link table's
            ' ChangeLoggedRowField points to, not from args.TableToSave.
            logRow(Me.MasterTable.LoggedTableNameField.Name) = Me.LinkTable.ChangeLoggedRowField.MasterTable.Name
            logRow(Me.MasterTable.LoggedTableFriendlyNameField.Name) = Me.MasterTable.LoggedTableFriendlyNameField.TrimToMaxLength(Me.LinkTable.ChangeLoggedRowField.MasterTable.FriendlyName).Trim()
            ' A Nothing row marks a deletion entry, which uses the ID and description captured
            ' before the save.
            If info.AddedOrUpdatedRow Is Nothing Then
              logRow(Me.MasterTable.LoggedRowIdField.Name) = info.DeletedRowId
              logRow(Me.MasterTable.LoggedRowDescriptionField.Name) = info.DeletedRowDescription
              logRow(Me.MasterTable.LoggedRowReferenceField.Name) = Me.MasterTable.LoggedRowReferenceField.Serialize(New ArbitraryReferenceValue(Me.LinkTable.ChangeLoggedRowField.MasterTable.Name, info.DeletedRowId))
            Else
              Dim rowId As Guid = CType(info.AddedOrUpdatedRow("ID"), Guid)
              logRow(Me.MasterTable.LoggedRowIdField.Name) = rowId
              ' For inserts and updates the description is built from the saved row through the
              ' edit view.
              logRow(Me.MasterTable.LoggedRowDescriptionField.Name) = args.TableToSave.RowDescriptionByEditView(args.Transaction, True, info.AddedOrUpdatedRow, Nothing)
              logRow(Me.MasterTable.LoggedRowReferenceField.Name) = Me.MasterTable.LoggedRowReferenceField.Serialize(New ArbitraryReferenceValue(Me.LinkTable.ChangeLoggedRowField.MasterTable.Name, rowId))
            End If
            ' The link and value rows below copy logRow("ID"), so the log row is saved first
            ' within the same transaction.
            logAccessor.SaveData(args.Transaction)

            ' Deleted rows get no link row; they are identified only by the ID, description and
            ' serialized reference on the log row.
            If info.AddedOrUpdatedRow IsNot Nothing Then
              Dim linkRow As DataRow = linkAccessor.AddNewRow()
              linkRow(Me.LinkTable.RowChangeLogField.Name) = logRow("ID")
              linkRow(Me.LinkTable.ChangeLoggedRowField.Name) = info.AddedOrUpdatedRow("ID")
              linkAccessor.SaveData(args.Transaction)
              ' Clearing after each save gives the next entry an empty accessor, so earlier rows
              ' are not added again.
              linkAccessor.ClearData()
            End If

            If info.FieldValueInfos.Count > 0 Then
              For Each valueInfo As FieldValueInfo In info.FieldValueInfos
                Dim valueRow As DataRow = valueAccessor.AddNewRow()
                With Me.MasterTable.FieldValueTable
                  valueRow(.RowChangeLogField.Name) = logRow("ID")
                  valueRow(.FieldIndexField.Name) = valueInfo.FieldIndex
                  Dim fld As Field = args.TableToSave.Fields(valueInfo.FieldIndex)
                  valueRow(.FieldNameField.Name) = fld.Name
                  valueRow(.FieldFriendlyNameField.Name) = .FieldFriendlyNameField.TrimToMaxLength(fld.FriendlyName).Trim()

                  ' Blob values go raw into the blob column; Guid values go both into the Guid
                  ' column and serialized; all other types are stored only serialized.
                  If TypeOf fld Is BlobField Then
                    valueRow(.OldBlobValueField.Name) = valueInfo.OldValue
                  Else
                    If TypeOf fld Is GuidField Then valueRow(.OldGuidValueField.Name) = valueInfo.OldValue
                    valueRow(.OldValueField.Name) = .OldValueField.Serialize(valueInfo.OldValue, True)
                  End If
                  ' Empty text leaves the column unset; for a delete NewValueText is String.Empty,
                  ' so no new text is written.
                  If Not String.IsNullOrEmpty(valueInfo.OldValueText) Then valueRow(.OldValueTextField.Name) = Me.MasterTable.FieldValueTable.OldValueTextField.TrimToMaxLength(valueInfo.OldValueText)

                  If TypeOf fld Is BlobField Then
                    valueRow(.NewBlobValueField.Name) = valueInfo.NewValue
                  Else
                    If TypeOf fld Is GuidField Then valueRow(.NewGuidValueField.Name) = valueInfo.NewValue
                    valueRow(.NewValueField.Name) = .NewValueField.Serialize(valueInfo.NewValue, True)
                  End If
                  If Not String.IsNullOrEmpty(valueInfo.NewValueText) Then valueRow(.NewValueTextField.Name) = Me.MasterTable.FieldValueTable.NewValueTextField.TrimToMaxLength(valueInfo.NewValueText)
                End With
              Next
              valueAccessor.SaveData(args.Transaction)
              valueAccessor.ClearData()
            End If

            logAccessor.ClearData()
          End If
        Next

        ' Emptied after writing so the next save starts without entries from this one.
        myLogInfos.Clear()
      End If
    End Sub

    ''' <summary>
    ''' Captured values of one field for one log entry; the texts default to String.Empty so the
    ''' IsNullOrEmpty checks treat them as absent.
    ''' </summary>
    Private Class FieldValueInfo

      Public Sub New()
        Me.OldValueText = String.Empty
        Me.NewValueText = String.Empty
      End Sub

      Friend Property FieldIndex As Integer
      Friend Property OldValue As Object
      Friend Property OldValueText As String
      Friend Property NewValue As Object
      Friend Property NewValueText As String
    End Class

    ''' <summary>
    ''' One pending log entry; DeletedRowId and DeletedRowDescription are used only when
    ''' AddedOrUpdatedRow is Nothing.
    ''' </summary>
    Private Class LogInfo

      Public Sub New()
        Me.DeletedRowDescription = String.Empty
        Me.FieldValueInfos = New List(Of FieldValueInfo)
      End Sub

      Friend Property ChangeType As RowChangeTypeFieldValue
      Friend Property DeletedRowId As Guid
      Friend Property DeletedRowDescription As String
      Friend Property AddedOrUpdatedRow As DataRow
      Friend Property FieldValueInfos As List(Of FieldValueInfo)
    End Class
  End Class

  ''' <summary>
  ''' Business rule to intercept boolean fields. If such a field is set to true in a row,
  ''' it is set to false in all other rows of the same table.
  ''' </summary>
  Public Class SettingBooleanFieldResetsFieldInOtherRows
    Inherits RowBasedBusinessRuleBase

    Public ReadOnly Property BooleanField As BooleanField

    ''' <summary>
    ''' Optional filter field. If a filter field is specified, the boolean is only
    ''' reset in rows which have the same value in the filter field.
    ''' </summary>
    Public ReadOnly Property FilterField As Field

    ''' <summary>
    ''' Without a filter field the boolean is reset across the whole table.
    ''' </summary>
    Public Sub New(ByVal booleanField As BooleanField)
      MyBase.New()
      If booleanField Is Nothing Then Throw New ArgumentNullException("booleanField")
      If booleanField.Parent Is Nothing Then Throw New ArgumentException("booleanField must belong to a table.")
      Me._BooleanField = booleanField
    End Sub

    ''' <summary>
    ''' The filter field must belong to the same table as the boolean field.
    ''' </summary>
    Public Sub New(ByVal booleanField As BooleanField, filterField As Field)
      MyBase.New()
      If booleanField Is Nothing Then Throw New ArgumentNullException("booleanField")
      If booleanField.Parent Is Nothing Then Throw New ArgumentException("booleanField must belong to a table.")
      If filterField Is Nothing Then Throw New ArgumentNullException("filterField")
      If filterField.Parent IsNot booleanField.Parent Then Throw New ArgumentException("filterField must belong to the same table as booleanField.")
      Me._BooleanField = booleanField
      Me._FilterField = filterField
    End Sub

    Public Overrides Sub InterceptBeforeSave(ByVal args As InterceptionArgs)
      If args Is Nothing Then Throw New ArgumentNullException("args")
      ' Filter values already handled in this batch; the first row set to True for a value wins.
      ' Example: rows A and B both set True with filter value 5: A clears the other rows, then B
      ' is set back to False.
      Dim handledFilterValues As New HashSet(Of Object)()
      ' A private sentinel object standing for the no-filter case, so that case takes exactly one
      ' entry in the set.
      Dim noFilter As New Object

      For Each row As DataRow In args.ChangedRows
        If (row.RowState = DataRowState.Added Or row.RowState = DataRowState.Modified) AndAlso True.Equals(row(Me.BooleanField.Name)) Then

          Dim filterValue As Object
          If Me.FilterField Is Nothing Then
            filterValue = noFilter
          Else
            filterValue = row(Me.FilterField.Name)
          End If
          ' The set compares filter values with their default equality, so boxed values of the
          ' same type and value match.
          If handledFilterValues.Contains(filterValue) Then
            ' ignore row, if value already reset...
            row(Me.BooleanField.Name) = False
          Else
            Dim ta As New TableAccessor(Me.BooleanField.Parent)
            ' The saved row's own ID is excluded from the reset.
            Dim rowId As Object = row("ID")

            ' For large tables only the matching rows are found by primary key and loaded one by
            ' one; otherwise the whole table is loaded.
            If Me.BooleanField.Parent.ManyRowsExpected Then
              Dim foundIDs As Guid()
              If Me.FilterField Is Nothing Then
                ' Matches rows whose primary key differs from rowId and whose boolean is True.
                foundIDs = Me.BooleanField.Parent.FindPrimaryKeys(args.Transaction, New Field() {Me.BooleanField.Parent.PrimaryKeyField, Me.BooleanField}, New ComparisonType() {ComparisonType.Unequals, ComparisonType.Equals}, New Object() {rowId, True}, 0, False)
              Else
                foundIDs = Me.BooleanField.Parent.FindPrimaryKeys(args.Transaction, New Field() {Me.BooleanField.Parent.PrimaryKeyField, Me.BooleanField, Me.FilterField}, New ComparisonType() {ComparisonType.Unequals, ComparisonType.Equals, ComparisonType.Equals}, New Object() {rowId, True, filterValue}, 0, False)
              End If
              For Each foundID In foundIDs
                ta.FindRow(args.Transaction, foundID)
              Next
            Else
              ta.LoadData(args.Transaction)
            End If

            Dim rowsModified As Boolean = False
            ' The conditions are checked again because the full-table path loads every row, not
            ' only matches.
            For Each otherRow As DataRow In ta.FirstTable.Rows
              If True.Equals(otherRow(Me.BooleanField.Name)) AndAlso _
              Not Field.AreValuesEqual(otherRow("ID"), rowId) AndAlso _
              (Me.FilterField Is Nothing OrElse Field.AreValuesEqual(otherRow(Me.FilterField.Name), filterValue)) Then
                otherRow(Me.BooleanField.Name) = False
                rowsModified = True
              End If
            Next
            If rowsModified Then
              ' The other rows are saved through a separate accessor inside the same transaction
              ' as the current save.
              ta.SaveData(args.Transaction)

              ' remember the change
              args.Accessor.TablesModifiedByBusinessRules.Include(Me.BooleanField.Parent)
            End If

            ' Only recorded after the reset has run, so later rows with this value are the ones
            ' forced to False.
            handledFilterValues.Add(filterValue)
          End If

        End If
      Next
    End Sub
  End Class

  ''' <summary>
  ''' Records inserted and/or updated rows before a save and touches each of them in the
  ''' LastRecentlyUsedRowTable after the save, by row ID.
  ''' </summary>
  Public Class TouchLastRecentlyUsedRow
    Inherits RowBasedBusinessRuleBase

    Public ReadOnly Property LastRecentlyUsedRowTable As LastRecentlyUsedRowTable

    ''' <summary>
    ''' Specifies, whether touching rows takes place when inserting rows.
    ''' </summary>
    Public ReadOnly Property TouchOnInsert As Boolean

    ''' <summary>
    ''' Specifies, whether touching rows takes place when updating rows.
    ''' </summary>
    Public ReadOnly Property TouchOnUpdate As Boolean

    Public Sub New(ByVal lastRecentlyUsedRowTable As LastRecentlyUsedRowTable, ByVal touchOnInsert As Boolean, ByVal touchOnUpdate As Boolean)
      MyBase.New()
      If lastRecentlyUsedRowTable Is Nothing Then Throw New ArgumentNullException("lastRecentlyUsedRowTable")
      ' A rule with both flags False would never touch anything, so that combination is rejected.
      If Not (touchOnInsert Or touchOnUpdate) Then Throw New ArgumentException("At least one of the parameter touchOnInsert or touchOnUpdate must be True.")
      Me._LastRecentlyUsedRowTable = lastRecentlyUsedRowTable
      Me._TouchOnInsert = touchOnInsert
      Me._TouchOnUpdate = touchOnUpdate
    End Sub

    ''' <summary>
    ''' Rows picked in InterceptBeforeSave and consumed in InterceptAfterSave.
    ''' </summary>
    Private myTouchedRows As New List(Of DataRow)

    Public Overrides Sub InterceptBeforeSave(ByVal args As InterceptionArgs)
      If args Is Nothing Then Throw New ArgumentNullException("args")

      ' Clearing first drops anything left from an earlier save.
      myTouchedRows.Clear()
      For Each row As DataRow In args.ChangedRows
        ' Row state is checked before the save, while the rows are still marked Added or Modified.
        If (Me.TouchOnInsert AndAlso row.RowState = DataRowState.Added) OrElse (Me.TouchOnUpdate AndAlso row.RowState = DataRowState.Modified) Then
          myTouchedRows.Add(row)
        End If
      Next
    End Sub

    ''' <summary>
    ''' The Finally block empties the list even if TouchRow throws, so those rows are not touched on
    ''' the next save.
    ''' </summary>
    Public Overrides Sub InterceptAfterSave(ByVal args As InterceptionArgs)
      Try
        For Each row As DataRow In myTouchedRows
          ' The ID is read from the current version of each row.
          LastRecentlyUsedRowTable.TouchRow(args.Transaction, CType(row("ID"), Guid))
        Next
      Finally
        myTouchedRows.Clear()
      End Try
    End Sub
  End Class

End Namespace
