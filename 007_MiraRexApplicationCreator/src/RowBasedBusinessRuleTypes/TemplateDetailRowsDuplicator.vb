Option Strict On
Imports System.Data

Namespace RowBasedBusinessRuleTypes
  ''' <summary>
  ''' Implements a rule that copies the rows of a template table as new detail rows
  ''' of each saved row, unless a similar detail row already exists.
  ''' </summary>
  ''' <remarks>
  ''' When filter fields are given, only those template rows are copied whose filter field
  ''' value matches the filter field value of the saved row.
  ''' </remarks>
  Partial Public Class TemplateDetailRowsDuplicator : Inherits RowBasedBusinessRuleBase
#Region " Auxiliary function Check "
    ''' <summary>
    ''' Shared by both constructors: it rejects null arguments and stores them.
    ''' </summary>
    Private Sub Check(ByVal sourceTable As Table, ByVal detailReference As FieldTypes.ReferenceField)
      If sourceTable Is Nothing Then Throw New ArgumentNullException("sourceTable")
      If detailReference Is Nothing Then Throw New ArgumentNullException("detailReference")
      myTemplateTable = sourceTable
      myDetailReference = detailReference
    End Sub
#End Region

#Region " Constructors "
#Region " internal Constructor TemplateDetailRowsDuplicator(Table, FieldTypes.ReferenceField) "
    Public Sub New(ByVal templateTable As Table, ByVal detailReference As FieldTypes.ReferenceField)
      MyBase.New()
      Check(templateTable, detailReference)
    End Sub
#End Region
#Region " internal Constructor TemplateDetailRowsDuplicator(Table, FieldTypes.ReferenceField, Field, Field) "
    Public Sub New(ByVal templateTable As Table, ByVal detailReference As FieldTypes.ReferenceField, _
      ByVal filterFieldInMasterTable As Field, ByVal filterFieldInTemplateTable As Field)
      MyBase.New()
      ' Check must run first, because the test below reads myDetailReference.
      Check(templateTable, detailReference)
      If filterFieldInMasterTable Is Nothing Then Throw New ArgumentNullException("filterFieldInMasterTable")
      If filterFieldInTemplateTable Is Nothing Then Throw New ArgumentNullException("filterFieldInTemplateTable")
      ' The master filter field must be in the detail reference's master table and the template
      ' filter field in the template table. Both must have the same DataType, because the saved
      ' row's value is used to query the template table.
      If Not (filterFieldInMasterTable.Parent Is myDetailReference.MasterTable) Then Throw New ArgumentException( _
        "filterFieldInCurrentTable must belong to the detailReference.MasterTable.")
      If Not (filterFieldInTemplateTable.Parent Is templateTable) Then Throw New ArgumentException( _
        "filterFieldInSourceTable must belong to the sourceTable.")
      If Not (filterFieldInMasterTable.DataType Is filterFieldInTemplateTable.DataType) Then Throw New ArgumentException( _
        "filterFieldInCurrentTable and filterFieldInSourceTable must have the same DataType.")

      myFilterFieldInTemplateTable = filterFieldInTemplateTable
      myFilterFieldInMasterTable = filterFieldInMasterTable
    End Sub
#End Region
#End Region

#Region " Properties "
    Private myTemplateTable As Table
    Private myDetailReference As FieldTypes.ReferenceField
    Private myFilterFieldInMasterTable As Field
    Private myFilterFieldInTemplateTable As Field
#End Region

    ''' <summary>
    ''' Returns True if the detail table already holds a row that matches the template row on any
    ''' unique index other than the primary key index. The detail reference field is always part of
    ''' the key, so only the detail rows of this master row count. With no such index this returns
    ''' False, so every template row is copied.
    ''' </summary>
    Private Function SimilarRowExists(ByVal row As DataRow, _
      ByVal table As Table, ByVal transaction As IDbTransaction, _
      ByVal detailReference As FieldTypes.ReferenceField, ByVal detailValue As Object) As Boolean
      'Check all unique indexes whether there already is a row in the detail table with the same key values.
      For Each uniqueIndex As Index In table.Indexes
        If uniqueIndex.Unique And Not (uniqueIndex Is table.PrimaryKeyIndex) Then
          'Build Key values from current row.
          Dim keyFields As List(Of Field) = New List(Of Field)
          Dim keyValues As List(Of Object) = New List(Of Object)
          For Each currentIndexField As IndexField In uniqueIndex.Fields
            If Not (currentIndexField.Field Is table.PrimaryKeyField) Then
              ' Index fields missing from the template row are left out of the key, which makes
              ' the match broader.
              If row.Table.Columns.Contains(currentIndexField.Field.Name) Then
                keyFields.Add(currentIndexField.Field)
                If currentIndexField.Field Is detailReference Then
                  keyValues.Add(detailValue)
                Else
                  keyValues.Add(row(currentIndexField.Field.Name))
                End If
              End If
            End If
          Next
          If Not (keyFields.Contains(detailReference)) Then
            keyFields.Add(detailReference)
            keyValues.Add(detailValue)
          End If
          'Based upon this index, check for a matching row ID in the database.
          If table.FindPrimaryKeys(transaction, keyFields.ToArray, keyValues.ToArray, 1, False).Length > 0 Then Return True
        End If
      Next
      Return False
    End Function

#Region " Rules "

#Region " InterceptAfterSave(ByVal args As InterceptionArgs) : Copy template rows as detail rows "
    Public Overrides Sub InterceptAfterSave(ByVal args As InterceptionArgs)
      ' A NULL filter value falls back to Guid.Empty. Such a row is then skipped below unless that
      ' key is already cached.
      Dim CurrentMasterRowFilterValue As Guid = Guid.Empty
      ' One template-key query per distinct filter value per call, shared by all saved rows with
      ' that value.
      Dim PrimaryKeyCache As New Dictionary(Of Guid, Guid())
      ' Created on first use and reused for every saved row. It is cleared after each save so rows
      ' are not saved twice.
      Dim DetailAccessor As DataAccessor = Nothing
      'Check all saved rows.
      For Each DetailRow As DataRow In args.ChangedRows
        'If there is a filter field combination, extract the filter value from the detail row.
        If Not (myFilterFieldInTemplateTable Is Nothing) Then
          Dim valueOfFieldInMasterTableInDetailRow As Object = DetailRow(myFilterFieldInMasterTable.Name)
          If Convert.IsDBNull(valueOfFieldInMasterTableInDetailRow) Then
            CurrentMasterRowFilterValue = Guid.Empty
          Else
            CurrentMasterRowFilterValue = CType(valueOfFieldInMasterTableInDetailRow, Guid)
            'Preload list of template rows matching the given filter.
            If Not (PrimaryKeyCache.ContainsKey(CurrentMasterRowFilterValue)) Then
              PrimaryKeyCache(CurrentMasterRowFilterValue) = _
                myTemplateTable.FindPrimaryKeys(args.Transaction, myFilterFieldInTemplateTable, CurrentMasterRowFilterValue, 0, True)
            End If
          End If
        Else
          'If no filter is given, cache the keys of all template rows under the empty key.
          If Not (PrimaryKeyCache.ContainsKey(Guid.Empty)) Then
            ' Without a filter, every saved row gets all template rows.
            PrimaryKeyCache(Guid.Empty) = myTemplateTable.FindPrimaryKeys(args.Transaction, 0, True)
          End If
        End If
        If PrimaryKeyCache.ContainsKey(CurrentMasterRowFilterValue) Then
          'If an appropriate filter value exists, extract the list of template table rows and process them all.
          If DetailAccessor Is Nothing Then DetailAccessor = New DataAccessor(myDetailReference.Parent)
          For Each SourceDetailRowPK As Guid In PrimaryKeyCache(CurrentMasterRowFilterValue)
            Dim sourceRow As DataRow = args.RowCache.GetRow(myTemplateTable, SourceDetailRowPK)
            'Does a similar detail row already exist?
            If Not (SimilarRowExists(sourceRow, myDetailReference.Parent, args.Transaction, _
              myDetailReference, DetailRow("ID"))) Then
              'In this case add the missing detail row.
              Dim NewDetailRow As DataRow = DetailAccessor.NewRow
              ' Copies only fields that exist by name in the detail table. System and
              ' server-determined fields are skipped.
              For Each currentField As Field In myTemplateTable.Fields
                If Not (currentField.IsSystemField) AndAlso Not (currentField.IsServerDetermined) _
                  AndAlso Not (myDetailReference.Parent.Fields(currentField.Name) Is Nothing) Then
                  NewDetailRow(currentField.Name) = sourceRow(currentField.Name)
                End If
              Next
              ' Links the copy to the saved row and overwrites any copied value in that column.
              NewDetailRow(myDetailReference.Name) = DetailRow("ID")
              DetailAccessor.AddRow(NewDetailRow)
            End If
          Next
          'If we have found some new detail rows to save, save them now.
          If DetailAccessor.Data.Tables(0).Rows.Count > 0 Then
            ' The copies are saved in the same transaction, once per saved row, and the detail
            ' table is reported as modified.
            DetailAccessor.SaveData(args.Transaction)
            DetailAccessor.ClearData()
            args.Accessor.TablesModifiedByBusinessRules.Include(myDetailReference.Parent)
          End If
        End If
      Next
    End Sub
#End Region

#End Region
  End Class
End Namespace
