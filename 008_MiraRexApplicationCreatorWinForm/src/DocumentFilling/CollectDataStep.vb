' Collects, on a background thread, placeholder values for one database row, for the rows it
' references (parents) and for the rows that reference it (children), recursively. Placeholder
' names are built from prefixes: a reference adds its friendly name and "_", and a child row gets
' both a numbered "#n_" form and a "[row description]_" form. A dictionary of visited primary keys
' per table stops cycles and repeated rows. Row and placeholder limits and the abort flag are
' checked at row boundaries. When the work ends, PostProcessResult either aborts the wizard or
' moves on to ChooseTemplateStep.
Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.AdHocAnalysis
Imports MiraRex.ApplicationCreator.Reporting
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.Utilities.Logging
Imports MiraRex.Utilities.Collections
Imports System.Diagnostics.CodeAnalysis
Imports System.Data
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace DocumentFilling

   ''' <summary>Collects data from the given database row, and derived rows, into
   ''' the <see cref='PlaceholderNameValueDictionary'/> so that document filling can
   ''' insert that data into a template.</summary>
   Public Class CollectDataStep
      Inherits LogWorkWizardStepBase

      ''' <summary>
      ''' Passed to FindPrimaryKeys as the limit of child rows loaded per detail reference and
      ''' parent row.
      ''' </summary>
      Private Const MaxChildRowCount As Integer = 100
      ''' <summary>
      ''' ContinueCollecting allows counts up to and including this value. The counter is raised
      ''' before the check, so the 1001st counted row is refused and at most 1000 counted rows are
      ''' loaded.
      ''' </summary>
      Private Const MaxPlaceholderRowCount As Integer = 1000
      ''' <summary>
      ''' Checked only before each row, so one row can add all its fields and push the total past
      ''' 100,000.
      ''' </summary>
      Private Const MaxPlaceholderCount As Integer = 100000

      ''' <summary>
      ''' Counts only rows loaded with incrementPlaceholderRowCount set to True, so the numbered
      ''' "#n" copies of child rows do not use up the row limit.
      ''' </summary>
      Private myPlaceholderRowCount As Integer
      ''' <summary>
      ''' Nothing until the first progress message, then the earliest time of the next one.
      ''' </summary>
      Private myNextProgressTime As DateTime?

      Friend Sub New(ByVal table As Table, ByVal primaryKey As Guid)
         MyBase.New("CollectData", False)

         If table Is Nothing Then Throw New ArgumentNullException("table")
         ' An empty key identifies no row, so it is rejected like a missing argument.
         If primaryKey = Guid.Empty Then Throw New ArgumentNullException("primaryKey")
         myTable = table
         myPrimaryKey = primaryKey
      End Sub

      <SuppressMessage("Microsoft.Globalization", "CA1305:SpecifyIFormatProvider", MessageId:="MiraRex.ApplicationCreator.Wizards.LogWorkWizardStepBase.set_FriendlyName(System.String)")>
      <SuppressMessage("Microsoft.Globalization", "CA1305:SpecifyIFormatProvider", MessageId:="MiraRex.ApplicationCreator.Wizards.LogWorkWizardStepBase.set_Description(System.String)")>
      Public Overrides Sub InitializeStep()
         MyBase.InitializeStep()

         FriendlyName = "Daten werden gesammelt"
         Description = "Bitte warten Sie, bis die Sammlung der verfügbaren Datenfelder abgeschlossen ist."
         CanAbort = True
      End Sub

      Private Function ContinueCollecting() As Boolean
         Return (Not IsAbortRequested) AndAlso
            (myPlaceholderRowCount <= MaxPlaceholderRowCount) AndAlso
            (Placeholders.Count < MaxPlaceholderCount)
      End Function

      Private Sub ShowProgress()
         Dim now As DateTime = DateTime.Now
         ' A status message is sent at most about once per second, which keeps the UI thread from
         ' being flooded during deep recursion.
         If (Not myNextProgressTime.HasValue) OrElse (Not (now < myNextProgressTime.Value)) Then
            DisplayStatusMessageFromBackgroundThread("{0:N0} Platzhalter aus {1:N0} Datensätzen gesammelt", Placeholders.Count, myPlaceholderRowCount)
            myNextProgressTime = now.AddSeconds(1)
         End If
      End Sub

      Private Sub FillRowAndParentPlaceholders(ByVal table As Table,
                                               ByVal primaryKey As Guid,
                                               ByVal prefix As String,
                                               ByVal skipReference As ReferenceField,
                                               ByVal incrementPlaceholderRowCount As Boolean,
                                               ByVal visitedPrimaryKeysByTable As Dictionary(Of Table, HashSet(Of Guid)))
         ' The row is counted before the limit check, so a row refused by the limit still raises
         ' the counter.
         If incrementPlaceholderRowCount Then
            myPlaceholderRowCount += 1
            ShowProgress()
         End If
         If ContinueCollecting Then
            ' A row already in the given visited dictionary is skipped completely, neither its
            ' values nor its parents are added again.
            If (Not visitedPrimaryKeysByTable.ContainsKey(table)) OrElse (Not visitedPrimaryKeysByTable(table).Contains(primaryKey)) Then
               Dim transaction As IDbTransaction = CType(Parent, IUnitTestTransacted).UnitTestTransaction

               ' The row is marked before it is loaded, so a reference chain that leads back to
               ' this row stops here instead of recursing forever.
               If Not visitedPrimaryKeysByTable.ContainsKey(table) Then visitedPrimaryKeysByTable.Add(table, New HashSet(Of Guid))
               visitedPrimaryKeysByTable(table).Add(primaryKey)

               Dim query As New QueryDefinition(table, False)
               With query.Root
                  .FieldInfos.Add(table.PrimaryKeyField).Conditions.Add(New EqualsCondition(primaryKey))
                  For Each field As Field In table.Fields
                     ' skipReference leaves out the reference from a child row back to its master,
                     ' which is already being collected, and only the primary key and fields valid
                     ' for interactive ad hoc queries are shown.
                     If (field IsNot skipReference) AndAlso ((field Is table.PrimaryKeyField) OrElse field.IsValidForInteractiveAdHocQuery) Then
                        .EnsureFieldInfo(field).DisplayValue = True
                     End If
                  Next
                  'also add the supplement values to the available data fields for document filling, so that task-specific information like vehicle data
                  'can be used for document filling
                  For Each supplementFieldView As SupplementFieldView In table.SupplementFieldViews
                     For Each field As Field In supplementFieldView.ResultFields
                        If field.IsValidForInteractiveAdHocQuery Then
                           .FieldInfos.Add(field).DisplayValue = True
                        End If
                     Next
                  Next
               End With

               Dim formattedData As QueryDefinition.FormattedData = query.LoadFormattedData(transaction, True)
               Dim outputFields As OutputFieldCollection = query.GetOutputFields

               ' A row that is not found adds no placeholders and triggers no recursion into its
               ' parents.
               If formattedData.RowCount > 0 Then
                  Dim formattedRow As DataRow = formattedData.FormattedData.Rows(0)
                  Dim unformattedRow As DataRow = formattedData.UnformattedData.Rows(0)
                  For Each outputField As FieldInfo In outputFields
                     ' The name is the prefix plus the field's friendly name, for example
                     ' "Customer_" and "Name" give "Customer_Name", and both the raw and the
                     ' formatted value are stored.
                     Placeholders.Add(prefix & outputField.Field.FriendlyName, outputField.Field, unformattedRow(outputField.AliasName), formattedRow(outputField.AliasName).ToString)
                  Next
                  ShowProgress()

                  ' Parents are followed only after all values of this row are added, so this
                  ' row's placeholders come first.
                  For Each outputField As FieldInfo In outputFields
                     Dim referenceField As ReferenceField = TryCast(outputField.Field, ReferenceField)
                     If referenceField IsNot Nothing Then
                        Dim referenceFieldValue As Object = unformattedRow(outputField.AliasName)
                        If Not Convert.IsDBNull(referenceFieldValue) Then
                           ' The reference's friendly name extends the prefix for the master row,
                           ' and a DBNull reference has no master row to follow.
                           FillRowAndParentPlaceholders(referenceField.MasterTable, CType(referenceFieldValue, Guid), prefix & referenceField.FriendlyName & "_", Nothing, incrementPlaceholderRowCount, visitedPrimaryKeysByTable)
                        End If
                     End If
                  Next
               End If
            End If
         End If
      End Sub

      Private Sub FillChildAndParentPlaceholders(ByVal table As Table,
                                                 ByVal primaryKey As Guid,
                                                 ByVal prefix As String,
                                                 ByVal visitedPrimaryKeysByTable As Dictionary(Of Table, HashSet(Of Guid)),
                                                 ByVal markRowsAsVisited As Boolean)
         ' Every detail reference that points at this table is a source of child rows.
         If ContinueCollecting Then
            For Each detailReferences As ReferenceField In table.FindDetailReferences(False)
               Dim detailTable As Table = detailReferences.Parent
               ' Child tables are skipped if they are system or infrastructure tables, if their UI
               ' operations lack SelectFromAllTables, or if the current user lacks that
               ' permission.
               If ContinueCollecting AndAlso
                  (Not detailTable.IsSystemTable) AndAlso
                  (Not detailTable.IsInfrastructureTable) AndAlso
                  (detailTable.MaxUIOperations And Operations.SelectFromAllTables) = Operations.SelectFromAllTables AndAlso
                  detailTable.EditView.GetCurrentUserPermissions.IsGranted(Operations.SelectFromAllTables) Then
                  Dim rowCount As Integer = 0
                  For Each childPrimaryKey As Guid In detailTable.FindPrimaryKeys(CType(Parent, IUnitTestTransacted).UnitTestTransaction, detailReferences, primaryKey, MaxChildRowCount, True)
                     ' The number counts every child loaded, including ones skipped as visited, so
                     ' "#n" stays the child's position in the loaded list.
                     rowCount += 1
                     If ContinueCollecting AndAlso
                        ((Not visitedPrimaryKeysByTable.ContainsKey(detailTable)) OrElse
                        Not visitedPrimaryKeysByTable(detailTable).Contains(childPrimaryKey)) Then
                        ' The reference name is added only when it differs from the master table's
                        ' name. With master "Order", detail "Item" and a reference named "Order"
                        ' the prefix is "Item_", but with a reference named "Source order" it is
                        ' "Item_Source order_".
                        Dim additionalPrefix As String = prefix & detailTable.FriendlyName & "_"
                        If detailReferences.FriendlyName <> table.FriendlyName Then
                           additionalPrefix &= detailReferences.FriendlyName & "_"
                        End If

                        Dim prefixForDetailRowReferences As String = additionalPrefix & "#" & rowCount.ToString & "_"
                        ' The numbered form, for example "Item_#1_Quantity", uses a fresh visited
                        ' dictionary and no row counting, so it never blocks the described form
                        ' below.
                        FillRowAndParentPlaceholders(detailTable, childPrimaryKey, prefixForDetailRowReferences, detailReferences, False, New Dictionary(Of Table, HashSet(Of Guid)))
                        FillChildAndParentPlaceholders(detailTable, childPrimaryKey, prefixForDetailRowReferences, visitedPrimaryKeysByTable, False)

                        ' The described form puts the child's row description into brackets, for
                        ' example "Item_[desc]_Quantity".
                        Dim prefixForDetailRowValues As String = additionalPrefix & "[" & detailTable.RowDescription(UnitTestTransaction, childPrimaryKey, detailReferences) & "]_"
                        ' markRowsAsVisited is True only for direct children of the start row.
                        ' Only those are added to the shared dictionary, while deeper rows use
                        ' fresh dictionaries and can appear under several prefixes.
                        If markRowsAsVisited Then
                           FillRowAndParentPlaceholders(detailTable, childPrimaryKey, prefixForDetailRowValues, detailReferences, True, visitedPrimaryKeysByTable)
                        Else
                           FillRowAndParentPlaceholders(detailTable, childPrimaryKey, prefixForDetailRowValues, detailReferences, True, New Dictionary(Of Table, HashSet(Of Guid)))
                        End If
                        FillChildAndParentPlaceholders(detailTable, childPrimaryKey, prefixForDetailRowValues, visitedPrimaryKeysByTable, markRowsAsVisited)
                     End If
                  Next
               End If
            Next
         End If
      End Sub

      Protected Overrides Function DoWorkInBackgroundThread() As LogWorkWizardStepResult
         ' One dictionary shared by both passes, so a row already reached as a parent is not
         ' collected again as a child.
         Dim visitedPrimaryKeysByTable As New Dictionary(Of Table, HashSet(Of Guid))
         LogActionStartedFromBackgroundThread("Daten werden gesammelt")
         FillRowAndParentPlaceholders(Table, PrimaryKey, String.Empty, Nothing, True, visitedPrimaryKeysByTable)
         FillChildAndParentPlaceholders(Table, PrimaryKey, String.Empty, visitedPrimaryKeysByTable, True)
         LogActionFinishedFromBackgroundThread()

         ' Success is reported even when the limits or an abort cut the collection short, and
         ' PostProcessResult checks for the abort.
         Return New LogWorkWizardStepResult(True)
      End Function

      <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
      Protected Overrides Sub PostProcessResult()
         MyBase.PostProcessResult()
         If IsAbortRequested Then
            Parent.Abort()
         Else
            ' Forward is enabled and taken at once, so the user goes straight to the template
            ' choice without pressing Next.
            CanGoForward = True
            Parent.GoForward()
         End If
      End Sub

      ''' <summary>Gets the table that contains the row whose data shall be collected.</summary>
      Public ReadOnly Property Table As Table
         Get
            Return myTable
         End Get
      End Property
      Private ReadOnly myTable As Table

      ''' <summary>Gets the primary key of the row whose data shall be collected.</summary>
      Public ReadOnly Property PrimaryKey As Guid
         Get
            Return myPrimaryKey
         End Get
      End Property
      Private ReadOnly myPrimaryKey As Guid

      ''' <summary>Gets the name/value dictionary that contains the collected data.</summary>
      Public ReadOnly Property Placeholders As New PlaceholderNameValueDictionary

      Public Overrides Function GetNextStep() As WizardStepBase
         Return New ChooseTemplateStep
      End Function

   End Class

End Namespace
