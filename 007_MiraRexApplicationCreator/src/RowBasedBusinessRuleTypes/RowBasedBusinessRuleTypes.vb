Imports MiraRex.Utilities
Imports MiraRex.Utilities.ObjectExtensions
Imports MiraRex.Utilities.TypeExtensions
Imports MiraRex.ApplicationCreator.FieldTypes


#Region " BusinessRuleTypes.RowBased "

Namespace RowBasedBusinessRuleTypes


	#Region " Classes "


	''' <summary>
	''' Copies fields referenced from a parent row over to them.
	''' </summary>
    Public Class CopyFieldsFromParentRow : Inherits RowBasedBusinessRuleBase

        ''' <summary>
        ''' The reference whose value locates the parent row in MasterTable; the fields being filled
        ''' belong to Reference.Parent.
        ''' </summary>
        Public ReadOnly Property Reference() As ReferenceField

        Private myFieldsToCopy As Field()

        ''' <summary>
        ''' Paired by index with myParentFieldNames. Element i names a field of the referenced
        ''' table, whose value goes into element i of the table holding Reference.
        ''' </summary>
        Private myMasterFieldNames As String()

        Private myParentFieldNames As String()

		''' <summary>
		''' Initializes a new instance of the CopyFieldsFromParentRow class with a ReferenceField and the fields to copy, which have the same names in the referenced table and in the table of the ReferenceField.
		''' </summary>
        Public Sub New(ByVal reference As ReferenceField, ByVal ParamArray fieldsToCopy As Field())

            If reference Is Nothing Then Throw New ArgumentNullException("reference")
            If fieldsToCopy Is Nothing OrElse fieldsToCopy.Length = 0 Then Throw New ArgumentNullException("fieldsToCopy")
            For Each fieldToCopy As Field In fieldsToCopy
                If fieldToCopy Is Nothing Then Throw New ArgumentException("fieldsToCopy must not contain Nothing.", "fieldsToCopy")
                ' The copied values are written into rows of the reference's own table, so the
                ' fields must belong to that table.
                If Not fieldToCopy.Parent Is reference.Parent Then Throw New ArgumentException("fieldsToCopy must belong to the same table as reference.")
            Next


            Me._Reference = reference
            Me.myFieldsToCopy = fieldsToCopy

            Me.Init(True)

        End Sub

        ''' <summary>
		''' Initializes a new instance of the CopyFieldsFromParentRow class with a ReferenceField and the Names of the Fields to Copy in the referenced table and in the table of the ReferenceField.
		''' </summary>
        Public Sub New(ByVal reference As ReferenceField, ByVal masterTableFieldNames() As String, ByVal parentTableFieldNames() As String)

            If reference Is Nothing Then Throw New ArgumentNullException("reference")
            If masterTableFieldNames Is Nothing OrElse masterTableFieldNames.Length = 0 Then Throw New ArgumentNullException("masterTableFieldNames")
            If parentTableFieldNames Is Nothing OrElse parentTableFieldNames.Length = 0 Then Throw New ArgumentNullException("parentTableFieldNames")
            ' The two arrays are paired by index, so their lengths must match.
            If masterTableFieldNames.Length <> parentTableFieldNames.Length Then Throw New ArgumentException("masterTableFieldNames and parentTableFieldNames must have the same number of elements.")
            For Each masterTableFieldName As String In masterTableFieldNames
                If String.IsNullOrEmpty(masterTableFieldName) Then Throw New ArgumentException("masterTableFieldNames must only contain non-empty strings.")
            Next
            For Each parentTableFieldName As String In parentTableFieldNames
                If String.IsNullOrEmpty(parentTableFieldName) Then Throw New ArgumentException("parentTableFieldNames must only contain non-empty strings.")
            Next

            Me._Reference = reference
            Me.myMasterFieldNames = masterTableFieldNames
            Me.myParentFieldNames = parentTableFieldNames

            Me.Init(False)

        End Sub


        ''' <summary>
        ''' Validates names and types when the rule is created, so a misconfigured rule fails before
        ''' any row is saved.
        ''' </summary>
        Private Sub Init(ByVal getFieldNamesFromFields As Boolean)

			If getFieldNamesFromFields Then
				If Me.myFieldsToCopy Is Nothing Then Throw New ArgumentNullException("fieldsToCopy")

				' Both arrays get one slot per field because New String(n - 1) declares an upper
				' bound of n - 1. For example, 3 fields give indices 0 to 2.
				Me.myMasterFieldNames = New String(Me.myFieldsToCopy.Length - 1) {}
				Me.myParentFieldNames = New String(Me.myFieldsToCopy.Length - 1) {}

				Dim i As Integer
				For Each Field As Field In Me.myFieldsToCopy
					Me.myMasterFieldNames(i) = Field.Name
					Me.myParentFieldNames(i) = Field.Name
					i = i + 1
				Next
			Else
				If Me.myMasterFieldNames Is Nothing Then Throw New ArgumentNullException("masterFieldNames")
				If Me.myParentFieldNames Is Nothing Then Throw New ArgumentNullException("parentFieldNames")
				If Me.myMasterFieldNames.Length <> Me.myParentFieldNames.Length Then Throw New ArgumentException("masterFieldNames and parentFieldNames must have the same number of elements.")
			End If


			Dim masterFields As FieldCollection = Reference.MasterTable.Fields
			Dim parentFields As FieldCollection = Reference.Parent.Fields
			Dim MasterFieldName As String
			For Each MasterFieldName In Me.myMasterFieldNames
				If Not masterFields.Contains(MasterFieldName) Then Throw New ArgumentException(String.Format("Field '{0}' is not a member of table '{1}'.", MasterFieldName, Reference.MasterTable.Name))
			Next
			Dim ParentFieldName As String
			For Each ParentFieldName In Me.myParentFieldNames
				If Not Reference.Parent.Fields.Contains(ParentFieldName) Then Throw New ArgumentException(String.Format("Field '{0}' is not a member of table '{1}'.", ParentFieldName, Reference.Parent.Name))
			Next

			Dim i2 As Integer
			For i2 = 0 To Me.myMasterFieldNames.Length - 1
				' Types are compared by full name, so each pair must have exactly the same type.
				' Int32 against Int64, for example, is rejected when the rule is created rather
				' than at save time.
				If masterFields.Item(Me.myMasterFieldNames(i2)).DataType.FullName <> parentFields.Item(Me.myParentFieldNames(i2)).DataType.FullName Then
					Throw New ArgumentException( _
					  String.Format( _
					    String.Concat( _
					       "Data types don't match.", _
					       Environment.NewLine, _
					       Environment.NewLine, _
					       "    Table: {0}, Field: '{1}', Type: {2}", _
					       Environment.NewLine, _
					       "    Table: {3}, Field: '{4}', Type: {5}" _
					    ), _
					    Reference.Parent.Name, Me.myParentFieldNames(i2), parentFields.Item(Me.myParentFieldNames(i2)).DataType.FullName, _
					    Reference.MasterTable.Name, Me.myMasterFieldNames(i2), masterFields.Item(Me.myMasterFieldNames(i2)).DataType.FullName _
					  ) _
					)
				End If
			Next


		End Sub


		''' <summary>
		''' Runs before the save so the copied values are written together with the row itself.
		''' </summary>
		Public Overrides Sub InterceptBeforeSave(ByVal args As InterceptionArgs)

            MyBase.InterceptBeforeSave(args)

            ' One accessor on the master table serves the lookups for all changed rows.
            Dim parentAccessor As New DataAccessor(Me.Reference.MasterTable)
			For Each Row As System.Data.DataRow In args.ChangedRows
				' Deleted rows are skipped because reading the current values of a deleted DataRow
				' throws.
				If Row.RowState = System.Data.DataRowState.Added Or Row.RowState = System.Data.DataRowState.Modified Then
					' Without a reference value there is no parent row to copy from.
					If Not Convert.IsDBNull(Row.Item(Me.Reference.Name)) Then

						' The parent row is read only when at least one target field is null, so
						' rows whose copied fields are all filled need no lookup.
						Dim hasNewParentRow As Boolean = False
						Dim ParentFieldName As String
						For Each ParentFieldName In Me.myParentFieldNames
							If Convert.IsDBNull(Row.Item(ParentFieldName)) Then
								hasNewParentRow = True
								Exit For
							End If
                        Next


                        If hasNewParentRow Then
                            ' The reference value is read as the Guid key of the parent row in
                            ' MasterTable.
                            Dim parentRow As DataRow = parentAccessor.FindRow(args.Transaction, CType(Row.Item(Me.Reference.Name), Guid))
							' If no parent row is found, the row is saved without copied values.
							If Not parentRow Is Nothing Then

								Dim i As Integer
								For i = 0 To Me.myMasterFieldNames.Length - 1
									' Only target fields that are still null are filled, and only
									' from non-null parent values, so values already entered on
									' the row are never overwritten. For example, with A set and B
									' null, only B is copied.
									If Convert.IsDBNull(Row.Item(Me.myParentFieldNames(i))) AndAlso (Not Convert.IsDBNull(parentRow.Item(Me.myMasterFieldNames(i)))) Then
										Row.Item(Me.myParentFieldNames(i)) = parentRow.Item(Me.myMasterFieldNames(i))
									End If
                                Next

                            End If
                        End If

                    End If
                End If
            Next

        End Sub


	End Class


	#Region " FromToRangeDeterminesDetailRows(...) rules "

	''' <summary>
	''' Observing base class for FromToRangeDeterminesDetailRows(...) rules. All take two values (for example, StartDate, EndDate) from the master table and create DetailRows having a ReferenceField pointing to the master table row and a value field of type TFieldData, one for each value from the from value to the to value.
	''' </summary>
	Public MustInherit Class FromToRangeDeterminesDetailRowsBase(Of TFieldData As IComparable)
		Inherits RowBasedBusinessRuleBase

        Public ReadOnly Property MasterTableFromField() As RangeValidatingField

        Public ReadOnly Property MasterTableToField() As RangeValidatingField

        Public ReadOnly Property DetailTableValueField() As RangeValidatingField

        Public ReadOnly Property DetailTableReferenceField() As ReferenceField

		''' <summary>
		''' Returns every value the detail rows of one master row must hold for the range fromValue
		''' to toValue. The values must be distinct, because each one missing from the existing rows
		''' becomes a new row and a repeated value would be inserted twice.
		''' </summary>
		Protected MustOverride Function GetTargetValues(ByVal fromValue As TFieldData, ByVal toValue As TFieldData) As ICollection(Of TFieldData)

		''' <summary>
		''' Creates a FromToRangeDeterminesDetailRowsBase rule.
		''' </summary>
        ''' <param name="masterTableFromField">The field on the master table holding the from value.</param>
		''' <param name="masterTableToField">The field on the master table holding the to value.</param>
		''' <param name="detailTableValueField">The value field on the detail table.</param>
		Protected Sub New(ByVal masterTableFromField As RangeValidatingField, ByVal masterTableToField As RangeValidatingField, ByVal detailTableValueField As RangeValidatingField)

			If masterTableFromField Is Nothing Then Throw New ArgumentNullException("masterTableFromField")
			If masterTableToField Is Nothing Then Throw New ArgumentNullException("masterTableToField")
			If detailTableValueField Is Nothing Then Throw New ArgumentNullException("detailTableValueField")

            If masterTableFromField.Parent IsNot masterTableToField.Parent Then Throw New ArgumentException("masterTableFromField and masterTableToField must belong to the same table.")
            ' Using the same field for both bounds is rejected.
            If masterTableFromField Is masterTableToField Then Throw New ArgumentException("masterTableFromField and masterTableToField must be different fields.")


			' The detail table must hold exactly one ReferenceField to the master table. It links
			' each detail row to its master row.
			Me._DetailTableReferenceField = detailTableValueField.Parent.FindReferenceField(masterTableFromField.Parent)
			If Me.DetailTableReferenceField Is Nothing Then Throw New ArgumentException("detailTableReferenceField must belong to a table having exactly one ReferenceField to the master table.", "detailTableValueField")

			Me._MasterTableFromField = masterTableFromField
			Me._MasterTableToField = masterTableToField
			Me._DetailTableValueField = detailTableValueField

        End Sub

        ''' <summary>
        ''' Runs after the master rows are saved, so each new detail row can point at an existing
        ''' master row ID.
        ''' </summary>
        Public Overrides Sub InterceptAfterSave(ByVal args As InterceptionArgs)
            Dim localAccessor As DataAccessor = Nothing

            For Each Row As System.Data.DataRow In args.ChangedRows
                Dim fromValueObject As Object = Row.Item(Me.MasterTableFromField.Name)
                Dim toValueObject As Object = Row.Item(Me.MasterTableToField.Name)

                ' When either bound is null, the existing detail rows of this master row are left
                ' untouched rather than deleted.
                If Not (Convert.IsDBNull(fromValueObject) Or Convert.IsDBNull(toValueObject)) Then

                    Dim fromValue As TFieldData = CType(fromValueObject, TFieldData)
                    Dim toValue As TFieldData = CType(toValueObject, TFieldData)

                    ' The accessor is created for the first master row that has both bounds set
                    ' and is reused for the remaining rows.
                    If localAccessor Is Nothing Then localAccessor = New DataAccessor(args.Accessor.DbFactory, Me.DetailTableReferenceField.Parent.EditView, Me.DetailTableReferenceField)
                    localAccessor.LoadData(args.Transaction, False, Row.Item("ID"))

                    '................. Find valueList

                    Dim existingValues As New Dictionary(Of TFieldData, Boolean)
                    Dim targetValues As ICollection(Of TFieldData) = Me.GetTargetValues(fromValue, toValue)


                    '................. Delete all rows not in result of GetTargetValues(fromValue, toValue) and remember the values found in existing data.

                    For Each detailRow As DataRow In localAccessor.Data.Tables(0).Rows
                        Dim existingValue As TFieldData = CType(detailRow.Item(Me.DetailTableValueField.Name), TFieldData)
                        ' Rows whose value is still in the range are kept and the rest deleted;
                        ' the gaps are filled below. For example, with existing rows 1 to 5 and a
                        ' new range of 3 to 7, rows 1 and 2 are deleted, 3 to 5 are kept, and 6
                        ' and 7 are added.
                        If targetValues.Contains(existingValue) Then
                            ' The dictionary serves as a set of values already present. Two
                            ' existing detail rows with the same value inside the target range
                            ' make Add throw, so each detail value must be unique per master row.
                            existingValues.Add(existingValue, True)
                        Else
                            detailRow.Delete()
                        End If
                    Next

                    '................. Add new rows if targetValues has values not found in existing rows.

                    For Each targetValue As TFieldData In targetValues
                        If Not existingValues.ContainsKey(targetValue) Then
                            Dim newRow As DataRow = localAccessor.NewRow
                            newRow.Item(Me.DetailTableReferenceField.Name) = Row.Item("ID")
                            newRow.Item(Me.DetailTableValueField.Name) = targetValue
                            localAccessor.AddRow(newRow)
                        End If
                    Next

                    '................. Save

                    If localAccessor.Data.HasChanges Then
                        localAccessor.SaveData(args.Transaction)
                        ' Reports the detail table to the calling accessor as changed by a
                        ' business rule.
                        args.Accessor.TablesModifiedByBusinessRules.Include(localAccessor.View.ViewParts(0).ViewTables(0).Table)
                    End If
                End If
            Next

        End Sub

    End Class

	#End Region

	Public Class BooleanFieldInReferencedTableDeterminesOneToOneDetailRow : Inherits ReferencedFieldDependentRuleBase

		''' <summary>
		''' Creates a BooleanFieldInReferencedTableDeterminesOneToOneDetailRow rule based on the acondition of the fact that "When the ReferenceField is set to point to a referenced row having the boolean field set to True, the oneToOneDetailTable must have a 1:1 relationship to the masterTable via the referenceField returned by referenceField.FindReverseReference or referenceField.GetReverseReference (whereas detail tables have not more than one row)" and "When the boolean field is changed to False, delete the detail table row of the oneToOneDetailTable pointing to the master table row".
		''' </summary>
		''' <param name="watchedReferenceField">A ReferenceField of a detail table that has its DetailTable different from the table having the boolean field. This ReferenceField es of Type ReferenceField.ReferenceType.OneToOne or ReferenceField.ReferenceType.OneToOneFromParent.</param>
		''' <param name="booleanFieldInReferencedTable">The boolean field on the table referenced by watchedReferenceField.</param>
        Public Sub New(ByVal watchedReferenceField As ReferenceField, ByVal booleanFieldInReferencedTable As BooleanField, ByVal trueMeansCreateFalseMeansDelete As Boolean, ByVal oneToOneDetailTable As Table)

            MyBase.New(watchedReferenceField, True, booleanFieldInReferencedTable)

            If oneToOneDetailTable Is Nothing Then Throw New ArgumentNullException("oneToOneDetailTable")

            Me._OneToOneReferenceField = oneToOneDetailTable.FindReferenceField(watchedReferenceField.Parent)

            ' Only OneToMany is rejected, so OneToOne and OneToOneFromParent references pass.
            If Me.OneToOneReferenceField.Type = ReferenceField.ReferenceType.OneToMany Then Throw New ArgumentException("oneToOneDetailTable must have a 1:1 detail relationship to the table of the watchedReferenceField.")
            Me._TrueMeansCreateFalseMeansDelete = trueMeansCreateFalseMeansDelete
        End Sub

		''' <summary>
		''' Creates a BooleanFieldInReferencedTableDeterminesOneToOneDetailRow rule based on the acondition of the fact that "When the ReferenceField is set to point to a referenced row having the boolean field set to True, the oneToOneDetailTable must have a 1:1 relationship to the masterTable via the referenceField returned by referenceField.FindReverseReference or referenceField.GetReverseReference (whereas detail tables have not more than one row)" and "When the boolean field is changed to False, delete the detail table row of the oneToOneDetailTable pointing to the master table row".
		''' </summary>
		''' <param name="watchedReferenceField">A ReferenceField of a detail table that has its DetailTable different from the table having the boolean field. This ReferenceField es of Type ReferenceField.ReferenceType.OneToOne or ReferenceField.ReferenceType.OneToOneFromParent.</param>
		''' <param name="booleanFieldNameInReferencedTable">The name of the boolean field on the table referenced by watchedReferenceField.</param>
        Public Sub New(ByVal watchedReferenceField As ReferenceField, ByVal booleanFieldNameInReferencedTable As String, ByVal trueMeansCreateFalseMeansDelete As Boolean, ByVal oneToOneDetailTable As Table)

            ' MyBase.New must be the first statement of a Visual Basic constructor, so the field
            ' is handed to the base before the BooleanField type check below can run.
            MyBase.New(watchedReferenceField, True, watchedReferenceField.MasterTable.Fields(booleanFieldNameInReferencedTable))

            If Not TypeOf watchedReferenceField.MasterTable.Fields(booleanFieldNameInReferencedTable) Is BooleanField Then Throw New ArgumentException("booleanFieldNameInReferencedTable must denote a boolean field.", "booleanFieldNameInReferencedTable")
            If oneToOneDetailTable Is Nothing Then Throw New ArgumentNullException("oneToOneDetailTable")

            Me._OneToOneReferenceField = oneToOneDetailTable.FindReferenceField(watchedReferenceField.Parent)

            If Me.OneToOneReferenceField.Type = ReferenceField.ReferenceType.OneToMany Then Throw New ArgumentException("oneToOneDetailTable must have a 1:1 detail relationship to the table of the watchedReferenceField.")
            Me._TrueMeansCreateFalseMeansDelete = trueMeansCreateFalseMeansDelete
        End Sub

        Public ReadOnly Property OneToOneReferenceField() As ReferenceField

        Public ReadOnly Property TrueMeansCreateFalseMeansDelete() As Boolean

        Protected Overrides Sub InterceptRowAndFieldAfterSave(ByVal args As InterceptionArgs, ByVal changedRow As DataRow, ByVal referencedFieldValue As Object)

            '.......... First find any rows that may have been created as a detail row.

            Dim oneToOneTargetRows() As System.Guid = Me.OneToOneReferenceField.Parent.FindPrimaryKeys(args.Transaction, Me.OneToOneReferenceField, changedRow.Item("ID"), 1, False)

            ' Equality decides, not truth. With TrueMeansCreateFalseMeansDelete set to False, a
            ' False value creates the detail row and a True value deletes it. An empty field counts
            ' as False, like a missing referenced row (Nothing).
            If Convert.IsDBNull(referencedFieldValue) Then referencedFieldValue = Nothing
            If CType(referencedFieldValue, Boolean) = Me.TrueMeansCreateFalseMeansDelete Then
                If oneToOneTargetRows.Length = 0 Then
                    '.............. Create the detail row

                    Dim oneToOneTargetDataAccessor As New DataAccessor(args.Accessor.DbFactory, Me.OneToOneReferenceField.Parent.EditView)
                    Dim newRow As DataRow = oneToOneTargetDataAccessor.NewRow
                    newRow.Item(Me.OneToOneReferenceField.Name) = changedRow.Item("ID")
                    ' The new row goes through the detail table's field-based rules before it is
                    ' added and saved.
                    oneToOneTargetDataAccessor.CallFieldBasedBusinessRules(newRow, args.Transaction)
                    oneToOneTargetDataAccessor.AddRow(newRow)
                    oneToOneTargetDataAccessor.SaveData(args.Transaction)
                    args.Accessor.TablesModifiedByBusinessRules.Include(Me.OneToOneReferenceField.Parent)
                End If
            Else
                ' A detail row is deleted only when exactly one is found.
                If oneToOneTargetRows.Length = 1 Then
                    Dim oneToOneTargetDataAccessor As New DataAccessor(args.Accessor.DbFactory, Me.OneToOneReferenceField.Parent.EditView)
                    Dim targetRow As DataRow = oneToOneTargetDataAccessor.FindRow(args.Transaction, oneToOneTargetRows(0))
                    If Not targetRow Is Nothing Then
                        '............. Delete the detail row if it is there...
                        targetRow.Delete()
                        oneToOneTargetDataAccessor.SaveData(args.Transaction)
                        args.Accessor.TablesModifiedByBusinessRules.Include(Me.OneToOneReferenceField.Parent)
                    End If
                End If
            End If
        End Sub

    End Class

	Partial Public Class BooleanFieldDeterminesOneToOneDetailRowsOfReferencingTable : Inherits RowBasedBusinessRuleBase

        Private myTrueMeansCreateFalseMeansDelete As Boolean
        Private myBooleanField As BooleanField
        Private myOneToOneDetailReferenceField As ReferenceField
        Private myReferencingField As ReferenceField

        ''' <summary>
        ''' Shared by both constructors. referencingField must point at the boolean field's table,
        ''' and oneToOneDetailTable must have a 1:1 reference to referencingField's table.
        ''' </summary>
        Private Sub NewInternal(ByVal booleanField As BooleanField, ByVal trueMeansCreateFalseMeansDelete As Boolean, ByVal referencingField As ReferenceField, ByVal oneToOneDetailTable As Table)

            If booleanField Is Nothing Then Throw New ArgumentNullException("booleanField")
            If referencingField Is Nothing Then Throw New ArgumentNullException("referencingField")

            If referencingField.MasterTable IsNot booleanField.Parent Then Throw New ArgumentException("referencingField must reference the parent table of booleanField.")

            If oneToOneDetailTable Is Nothing Then Throw New ArgumentNullException("oneToOneDetailTable")

            Me.myOneToOneDetailReferenceField = oneToOneDetailTable.FindReferenceField(referencingField.Parent)

            If Me.myOneToOneDetailReferenceField.Type = ReferenceField.ReferenceType.OneToMany Then Throw New ArgumentException("oneToOneDetailTable must denote a 1:1 relation.")

            Me.myBooleanField = booleanField
            Me.myTrueMeansCreateFalseMeansDelete = trueMeansCreateFalseMeansDelete
            Me.myReferencingField = referencingField
        End Sub

        ''' <param name="booleanField">The field on this table that is examined to be true or false.</param>
        ''' <param name="referencingField">The ReferenceField pointing to the table that determines if detail rows of one-to-one detail table are created or deleted.</param>
        Public Sub New(ByVal booleanField As BooleanField, ByVal trueMeansCreateFalseMeansDelete As Boolean, ByVal referencingField As ReferenceField, ByVal oneToOneDetailTable As Table)
            NewInternal(booleanField, trueMeansCreateFalseMeansDelete, referencingField, oneToOneDetailTable)
        End Sub

        ''' <param name="booleanFieldName">The name of the field on the watchedTable that is examined to be true or false.</param>
        ''' <param name="referencingField">The ReferenceField pointing to the table that determines if detail rows of one-to-one detail table are created or deleted.</param>
        Public Sub New(ByVal watchedTable As Table, ByVal booleanFieldName As String, ByVal trueMeansCreateFalseMeansDelete As Boolean, ByVal referencingField As ReferenceField, ByVal oneToOneDetailTable As Table)
            ' CType throws InvalidCastException when the named field is not a BooleanField.
            NewInternal(CType(watchedTable.Fields(booleanFieldName), BooleanField), trueMeansCreateFalseMeansDelete, referencingField, oneToOneDetailTable)
        End Sub

        ''' <summary>
        ''' For every saved row, each row of the referencing table that points at it gets its
        ''' one-to-one detail row created or deleted according to the saved row's boolean value.
        ''' </summary>
        Public Overrides Sub InterceptAfterSave(ByVal args As InterceptionArgs)

            Dim accessor As DataAccessor = Nothing

            For Each Row As System.Data.DataRow In args.ChangedRows

                Dim rows() As System.Guid = Me.myReferencingField.Parent.FindPrimaryKeys(args.Transaction, Me.myReferencingField, Row.Item("ID"), 0, False)

                For Each id As System.Guid In rows
                    Dim ids() As System.Guid = Me.myOneToOneDetailReferenceField.Parent.FindPrimaryKeys(args.Transaction, Me.myOneToOneDetailReferenceField, id, 1, False)
                    If CType(Row.Item(Me.myBooleanField.Name), Boolean) = Me.myTrueMeansCreateFalseMeansDelete Then
                        If ids.Length = 0 Then
                            ' One accessor serves every create and delete step in this call and is
                            ' cleared before each later use.
                            If accessor Is Nothing Then
                                accessor = New DataAccessor(args.Accessor.DbFactory, Me.myOneToOneDetailReferenceField.Parent.EditView)
                            Else
                                accessor.ClearData()
                            End If
                            Dim newRow As DataRow = accessor.NewRow
                            newRow.Item(Me.myOneToOneDetailReferenceField.Name) = id
                            accessor.CallFieldBasedBusinessRules(newRow, args.Transaction)
                            accessor.AddRow(newRow)
                            accessor.SaveData(args.Transaction)
                            args.Accessor.TablesModifiedByBusinessRules.Include(Me.myOneToOneDetailReferenceField.Parent)
                        End If
                    Else
                        If ids.Length = 1 Then

                            If accessor Is Nothing Then
                                accessor = New DataAccessor(args.Accessor.DbFactory, Me.myOneToOneDetailReferenceField.Parent.EditView)
                            Else
                                accessor.ClearData()
                            End If

                            Dim row2 As DataRow = accessor.FindRow(args.Transaction, ids(0))
                            If row2 IsNot Nothing Then
                                row2.Delete()
                                accessor.SaveData(args.Transaction, True)
                                args.Accessor.TablesModifiedByBusinessRules.Include(Me.myOneToOneDetailReferenceField.Parent)
                            End If
                        End If
                    End If
                Next
            Next
        End Sub


	End Class


    Partial Public Class BooleanFieldDeterminesOneToOneDetailRow : Inherits RowBasedBusinessRuleBase


		Private myTrueMeansCreateFalseMeansDelete As Boolean
		Private myBooleanField As BooleanField
		Private myOneToOneReferenceField As ReferenceField

		''' <summary>
		''' Shared validation for both constructors. myTrueMeansCreateFalseMeansDelete is set by the
		''' constructors afterwards.
		''' </summary>
		Private Sub Check(ByVal booleanField As BooleanField, ByVal oneToOneReferenceField As ReferenceField)

			If booleanField Is Nothing Then Throw New ArgumentNullException("booleanField")
			If oneToOneReferenceField Is Nothing Then Throw New ArgumentNullException("oneToOneReferenceField")

            If oneToOneReferenceField.Type = ReferenceField.ReferenceType.OneToMany Then Throw New ArgumentException("The detail table must have a 1:1 detail relationship to the table of the boolean field.")

            ' Both tables must have the same parent, meaning they belong to the same database.
            If Not booleanField.Parent.Parent Is oneToOneReferenceField.Parent.Parent Then Throw New ArgumentException("The boolean field and the reference field must belong to tables of the same database.")


			Me.myBooleanField = booleanField
            Me.myOneToOneReferenceField = oneToOneReferenceField


        End Sub

		''' <summary>
		''' Creates a new instance of the BooleanFieldDeterminesOneToOneDetailRow class.
        ''' </summary>
		Public Sub New(ByVal booleanField As BooleanField, ByVal trueMeansCreateFalseMeansDelete As Boolean, ByVal oneToOneDetailTable As Table)

			' When oneToOneDetailTable has no reference to the boolean field's table,
			' FindReferenceField gives Nothing and Check rejects it with an ArgumentNullException.
			Me.Check(booleanField, oneToOneDetailTable.FindReferenceField(booleanField.Parent))
			Me.myTrueMeansCreateFalseMeansDelete = trueMeansCreateFalseMeansDelete

		End Sub

		''' <summary>
		''' Creates a new instance of the BooleanFieldDeterminesOneToOneDetailRow class.
		''' </summary>
		''' <param name="oneToOneReferenceField">A reversed reference field pointing from the 1:1 detail row to the parent row.</param>
		Public Sub New(ByVal booleanField As BooleanField, ByVal trueMeansCreateFalseMeansDelete As Boolean, ByVal oneToOneReferenceField As ReferenceField)

			Me.Check(booleanField, oneToOneReferenceField)
			Me.myTrueMeansCreateFalseMeansDelete = trueMeansCreateFalseMeansDelete

		End Sub

		''' <summary>
		''' Creates the one-to-one detail row when the boolean equals
		''' myTrueMeansCreateFalseMeansDelete and none exists yet. Deletes it when the boolean
		''' differs and exactly one exists.
		''' </summary>
		Public Overrides Sub InterceptAfterSave(ByVal args As InterceptionArgs)

			For Each Row As System.Data.DataRow In args.ChangedRows

				Dim rows() As System.Guid = Me.myOneToOneReferenceField.Parent.FindPrimaryKeys(args.Transaction, Me.myOneToOneReferenceField, Row.Item("ID"), 1, False)

                If CType(Row.Item(Me.myBooleanField.Name), Boolean) = Me.myTrueMeansCreateFalseMeansDelete Then
                    If rows.Length = 0 Then
                        Dim detailAccessor As New DataAccessor(args.Accessor.DbFactory, Me.myOneToOneReferenceField.Parent.EditView)
                        Dim newRow As DataRow = detailAccessor.NewRow
                        newRow.Item(Me.myOneToOneReferenceField.Name) = Row.Item("ID")
                        detailAccessor.CallFieldBasedBusinessRules(newRow, args.Transaction)
                        detailAccessor.AddRow(newRow)
                        detailAccessor.SaveData(args.Transaction)
                        args.Accessor.TablesModifiedByBusinessRules.Include(Me.myOneToOneReferenceField.Parent)
                    End If
                Else
                    If rows.Length = 1 Then

                        Dim localAccessor As New DataAccessor(args.Accessor.DbFactory, Me.myOneToOneReferenceField.Parent.EditView)

                        Dim row2 As DataRow = localAccessor.FindRow(args.Transaction, rows(0))
                        If row2 IsNot Nothing Then
                            row2.Delete()
                            localAccessor.SaveData(args.Transaction)
                            args.Accessor.TablesModifiedByBusinessRules.Include(Me.myOneToOneReferenceField.Parent)
                        End If
                    End If
                End If
            Next
        End Sub


	End Class

	#End Region

	#Region " FieldValue....NullsFields(..) - rules "

	''' <summary>
	''' Observing base class for FieldValueNullsFieldsBase rules. Depending on the value of a watched field, specified fields on the same table row are set to DBNull.Value or not.
	''' </summary>
	Public MustInherit Class FieldValueNullsFieldsBase : Inherits RowBasedBusinessRuleBase

        Private myWatchedField As Field
        Private myControlledFields() As Field

		''' <summary>
		''' Determines if the fields denoted by myControlledFields are to be set to DBNull.Value or not.
		''' </summary>
		''' <remarks>When True is returned, all myControlledFields will be set to DBNull.Value.</remarks>
        Protected MustOverride Function FieldsShouldBeNulled(ByVal watchedValue As Object, ByVal args As RowBasedBusinessRuleBase.InterceptionArgs) As Boolean

        Private Sub NewInternal(ByVal watchedField As Field, ByVal controlledFields() As Field)

            If watchedField Is Nothing Then Throw New ArgumentNullException("watchedField")
            If controlledFields Is Nothing OrElse controlledFields.Length = 0 Then Throw New ArgumentNullException("controlledFields")
            For Each controlledField As Field In controlledFields
                If controlledField Is Nothing Then Throw New ArgumentException("controlledFields must not contain null fields.", "controlledFields")
                If controlledField.Parent IsNot watchedField.Parent Then Throw New ArgumentException("All controlledFields must belong to the same table as watchedField.")
            Next

            Me.myWatchedField = watchedField
            Me.myControlledFields = controlledFields
        End Sub

        Protected Sub New(ByVal watchedField As Field, ByVal controlledField As Field)

            ' A single controlled field is wrapped in an array. A Nothing field is still rejected
            ' by NewInternal.
            Me.NewInternal(watchedField, New Field() {controlledField})

        End Sub

        Protected Sub New(ByVal watchedField As Field, ByVal controlledFields() As Field)

            Me.NewInternal(watchedField, controlledFields)

        End Sub

        ''' <summary>
        ''' Runs before the save so the cleared values are saved with the row. Deleted rows are
        ''' skipped because their current values cannot be read.
        ''' </summary>
        Public Overrides Sub InterceptBeforeSave(ByVal args As InterceptionArgs)

            For Each Row As System.Data.DataRow In args.ChangedRows
                If Row.RowState = System.Data.DataRowState.Added Or Row.RowState = System.Data.DataRowState.Modified Then

                    Dim sourceValue As Object = Row.Item(myWatchedField.Name)

                    If Me.FieldsShouldBeNulled(sourceValue, args) Then

                        For Each controlledField As Field In Me.myControlledFields
                            If Not Convert.IsDBNull(Row.Item(controlledField.Name)) Then Row.Item(controlledField.Name) = DBNull.Value
                        Next

                    End If
                End If
            Next

        End Sub

    End Class


    ''' <summary>
    ''' Sets fields to null depending on whether the value of a watched field is null.
    ''' </summary>
    Public Class NullValueNullsFields : Inherits FieldValueNullsFieldsBase

        ''' <summary>
        ''' True clears the controlled fields when the watched field is null; False clears them when
        ''' it has a value.
        ''' </summary>
        Public ReadOnly Property NullValueNullsControlledFields() As Boolean

		''' <summary>
		''' Creates a NullValueNullsFields instance that sets fields to DBNull.Value depending on whether their watchedField has a value.
		''' </summary>
        Public Sub New(ByVal watchedField As Field, ByVal nullValueNullsControlledFields As Boolean, ByVal controlledFields() As Field)

            MyBase.new(watchedField, controlledFields)
            Me._NullValueNullsControlledFields = nullValueNullsControlledFields

        End Sub

        ''' <summary>
        ''' Creates a NullValueNullsFields instance that sets a field to DBNull.Value depending on whether its watchedField has a value.
        ''' </summary>
        Public Sub New(ByVal watchedField As Field, ByVal nullValueNullsControlledField As Boolean, ByVal controlledField As Field)

            MyBase.New(watchedField, New Field() {controlledField})
            Me._NullValueNullsControlledFields = nullValueNullsControlledField

        End Sub

        Protected Overrides Function FieldsShouldBeNulled(ByVal watchedValue As Object, ByVal args As RowBasedBusinessRuleBase.InterceptionArgs) As Boolean

            ' With NullValueNullsControlledFields set to True, a DBNull watched value gives True =
            ' True and the fields are cleared, while a value of 5 gives False = True and they are
            ' kept. With the flag set to False, the result is reversed.
            Return Convert.IsDBNull(watchedValue) = Me.NullValueNullsControlledFields

        End Function

    End Class

	#End Region


End Namespace

#End Region
