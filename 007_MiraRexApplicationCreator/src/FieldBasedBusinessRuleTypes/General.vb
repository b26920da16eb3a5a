' Rules that copy values into a row's fields, filling a field only while it is still empty or, for
' date-times, moving it later. One copies a changed value into another field that is DBNull. One
' copies a string field into an empty string field, trimmed to its maximum length. One pulls
' fields from the row referenced through a reference field, and one carries a date-time that has a
' time part into a second date-time field. Each rule validates its fields in the constructor and
' does its work in Action, reading the row and the new value from the action arguments.
Namespace FieldBasedBusinessRuleTypes
	Public Class CopyFieldIntoEmptyField
		Inherits FieldBasedBusinessRuleBase

		Public Sub New(ByVal sourceField As Field, ByVal targetField As Field)
			MyBase.New(sourceField, targetField)
			If sourceField Is targetField Then
				Throw New ArgumentException("sourceField and targetField must be different fields.")
			End If
			If targetField.IsSystemField Then
				Throw New ArgumentException("targetField must not be a SystemField.", "targetField")
			End If
		End Sub

		''' <summary>
		''' Only the first needed field is tested and written; it is assigned by column name, so a
		''' value already present is left untouched.
		''' </summary>
		Public Overrides Sub Action(ByVal args As MiraRex.ApplicationCreator.FieldBasedBusinessRuleBase.ActionArgs)
			If Convert.IsDBNull(Me(args.Row, Me.NeededFields(0))) Then
				args.Row(Me.NeededFields(0).Name) = args.NewValue
			End If
		End Sub
	End Class

	Public Class CopyStringFieldIntoEmptyStringField
		Inherits FieldBasedBusinessRuleBase

		Public Sub New(ByVal sourceField As FieldTypes.StringField, ByVal targetField As FieldTypes.StringField)
			MyBase.New(sourceField, targetField)
			Me.TargetField = targetField
		End Sub

		Public Overrides Sub Action(ByVal args As MiraRex.ApplicationCreator.FieldBasedBusinessRuleBase.ActionArgs)
			If args Is Nothing Then
				Throw New ArgumentNullException("args")
			ElseIf Convert.IsDBNull(args.Row(TargetField.Name)) AndAlso Not Convert.IsDBNull(args.Row(WatchedField.Name)) Then
				args.Row(TargetField.Name) = TargetField.TrimToMaxLength(args.Row(WatchedField.Name))
			End If
		End Sub

		Public ReadOnly Property TargetField As FieldTypes.StringField

	End Class

	Public Class CopyFieldsFromParentRow
		Inherits FieldBasedBusinessRuleBase

		''' <summary>
		''' Each field must belong to the reference's own table, and Init reuses its name for the
		''' master table, so the referenced table needs a field with the same name and data type.
		''' </summary>
		Public Sub New(ByVal reference As FieldTypes.ReferenceField, ByVal ParamArray fieldsToCopy() As Field)
			MyBase.New()
			If reference Is Nothing Then
				Throw New ArgumentNullException("reference")
			ElseIf fieldsToCopy Is Nothing OrElse fieldsToCopy.Length = 0 Then
				Throw New ArgumentNullException("fieldsToCopy")
			End If
			For Each fld As Field In fieldsToCopy
				If fld Is Nothing Then
					Throw New ArgumentException("fieldsToCopy must not contain Nothing.", "fieldsToCopy")
				ElseIf Not fld.Parent Is reference.Parent Then
					Throw New ArgumentException("fieldsToCopy must belong to the same table as reference.")
				End If
			Next fld

			Me.Reference = reference
			myFieldsToCopy = fieldsToCopy
			Me.Init(True)
		End Sub

		''' <summary>
		''' The two arrays are parallel: element i of the master names is copied into element i of
		''' the parent names. Their lengths and field existence are checked here, and Init checks
		''' them again along with the data types.
		''' </summary>
		Public Sub New(ByVal reference As FieldTypes.ReferenceField, ByVal masterTableFieldNames() As String, ByVal parentTableFieldNames() As String)
			MyBase.New()
			If reference Is Nothing Then
				Throw New ArgumentNullException("reference")
			End If
			If masterTableFieldNames Is Nothing OrElse masterTableFieldNames.Length = 0 Then
				Throw New ArgumentNullException("masterTableFieldNames")
			End If
			If parentTableFieldNames Is Nothing OrElse parentTableFieldNames.Length = 0 Then
				Throw New ArgumentNullException("parentTableFieldNames")
			End If

			If masterTableFieldNames.Length <> parentTableFieldNames.Length Then
				Throw New ArgumentException("masterTableFieldNames and parentTableFieldNames must have the same number of elements.")
			End If

			For Each fldName As String In masterTableFieldNames
				If String.IsNullOrEmpty(fldName) Then
					Throw New ArgumentException("masterTableFieldNames must only contain non-empty strings.")
				ElseIf Not reference.MasterTable.Fields.Contains(fldName) Then
					Throw New ArgumentException("Field " & fldName & " does not exist in table " & reference.MasterTable.Name & ".", "masterTableFieldNames")
				End If
			Next fldName

			For Each fldName As String In parentTableFieldNames
				If String.IsNullOrEmpty(fldName) Then
					Throw New ArgumentException("parentTableFieldNames must only contain non-empty strings.")
				ElseIf Not reference.Parent.Fields.Contains(fldName) Then
					Throw New ArgumentException("Field " & fldName & " does not exist in table " & reference.Parent.Name & ".", "masterTableFieldNames")
				End If
			Next fldName

			Me.Reference = reference
			myMasterFieldNames = masterTableFieldNames
			myParentFieldNames = parentTableFieldNames
			Me.Init(False)
		End Sub

		Public Sub New(ByVal reference As FieldTypes.ReferenceField, ByVal masterTableFieldName As String, ByVal parentTableFieldName As String)
			MyBase.New()
			If reference Is Nothing Then
				Throw New ArgumentNullException("reference")
			ElseIf String.IsNullOrEmpty(masterTableFieldName) Then
				Throw New ArgumentNullException("masterTableFieldName")
			ElseIf String.IsNullOrEmpty(parentTableFieldName) Then
				Throw New ArgumentNullException("parentTableFieldName")
			End If
			If Not reference.MasterTable.Fields.Contains(masterTableFieldName) Then
				Throw New ArgumentException("Field " & masterTableFieldName & " does not exist in table " & reference.MasterTable.Name & ".", "masterTableFieldNames")
			ElseIf Not reference.Parent.Fields.Contains(parentTableFieldName) Then
				Throw New ArgumentException("Field " & parentTableFieldName & " does not exist in table " & reference.Parent.Name & ".", "masterTableFieldNames")
			End If
			Me.Reference = reference
			myMasterFieldNames = New String() {masterTableFieldName}
			myParentFieldNames = New String() {parentTableFieldName}
			Me.Init(False)
		End Sub

		''' <summary>
		''' Every constructor calls this after Reference is set. With getFieldNamesFromFields it
		''' builds identical master and parent name arrays from myFieldsToCopy; otherwise it
		''' requires both arrays to be set already and to have equal length. Every name must then
		''' exist in its table, and each pair must have the same DataType.FullName, so pairing a
		''' String parent field with a Guid master field throws.
		''' </summary>
		Private Sub Init(ByVal getFieldNamesFromFields As Boolean)
			If getFieldNamesFromFields Then
				If myFieldsToCopy Is Nothing Then
					Throw New ArgumentNullException("fieldsToCopy")
				Else
					Dim index As Integer = 0
					myMasterFieldNames = New String(myFieldsToCopy.Length - 1) {}
					myParentFieldNames = New String(myFieldsToCopy.Length - 1) {}
					For Each fld As Field In myFieldsToCopy
						myMasterFieldNames(index) = fld.Name
						myParentFieldNames(index) = fld.Name
						index += 1
					Next fld
				End If
			Else
				If myMasterFieldNames Is Nothing Then
					Throw New ArgumentNullException("masterFieldNames")
				ElseIf myParentFieldNames Is Nothing Then
					Throw New ArgumentNullException("parentFieldNames")
				End If
				If myMasterFieldNames.Length <> myParentFieldNames.Length Then
					Throw New ArgumentException("masterFieldNames and parentFieldNames must have the same number of elements.")
				End If
			End If

			Dim masterFields As Global.MiraRex.ApplicationCreator.FieldCollection = Me.Reference.MasterTable.Fields
			Dim parentFields As Global.MiraRex.ApplicationCreator.FieldCollection = Me.Reference.Parent.Fields
			For Each s As String In myMasterFieldNames
				If Not masterFields.Contains(s) Then
					Dim msg As String = String.Format("Field '{0}' is not a member of table '{1}'.", s, Me.Reference.MasterTable.Name)
					Throw New ArgumentException(msg)
				End If
			Next s
			For Each s As String In myParentFieldNames
				If Not Me.Reference.Parent.Fields.Contains(s) Then
					Dim msg As String = String.Format("Field '{0}' is not a member of table '{1}'.", s, Me.Reference.Parent.Name)
					Throw New ArgumentException(msg)
				End If
			Next s
			For i As Integer = 0 To myMasterFieldNames.Length - 1
				If masterFields(myMasterFieldNames(i)).DataType.FullName <> parentFields(myParentFieldNames(i)).DataType.FullName Then
					Dim msg As String = String.Format("Data types don't match." _
					 & Environment.NewLine _
					 & Environment.NewLine _
					 & "    Table: {0}, Field: '{1}', Type: {2}" _
					 & Environment.NewLine _
					 & "    Table: {3}, Field: '{4}', Type: {5}", Me.Reference.Parent.Name, Me.myParentFieldNames(i), parentFields(myParentFieldNames(i)).DataType.FullName, Me.Reference.MasterTable.Name, myMasterFieldNames(i), masterFields(myMasterFieldNames(i)).DataType.FullName)
					Throw New ArgumentException(msg)
				End If
			Next i
		End Sub

		Public Overrides Sub Action(ByVal args As MiraRex.ApplicationCreator.FieldBasedBusinessRuleBase.ActionArgs)
			Dim da As DataAccessor = New DataAccessor(Me.Reference.MasterTable)
			' Work is done only for added or modified rows whose reference is set. The master row
			' is looked up only if at least one target field is DBNull, so a fully filled row
			' skips the lookup.
			If (args.Row.RowState = DataRowState.Added Or args.Row.RowState = DataRowState.Modified) AndAlso Not Convert.IsDBNull(args.Row(Me.Reference.Name)) Then
				Dim hasDbName As Boolean = False
				For Each fieldName As String In myParentFieldNames
					If Convert.IsDBNull(args.Row(fieldName)) Then
						hasDbName = True
						Exit For
					End If
				Next fieldName
				If hasDbName Then
					' The reference column is cast to Guid and used as the key for FindRow within
					' the caller's transaction; if no master row is found, nothing is copied.
					Dim row As DataRow = da.FindRow(args.Transaction, CType(args.Row(Me.Reference.Name), Guid))
					If Not row Is Nothing Then
						For i As Integer = 0 To myMasterFieldNames.Length - 1
							' A pair is copied only when the target is empty and the master value
							' is not, so existing values are never overwritten and nulls are never
							' copied.
							If Convert.IsDBNull(args.Row(myParentFieldNames(i))) AndAlso Not Convert.IsDBNull(row(Me.myMasterFieldNames(i))) Then
								args.Row(Me.myParentFieldNames(i)) = row(Me.myMasterFieldNames(i))
							End If
						Next i
					End If
				End If
			End If
		End Sub

		Public ReadOnly Property Reference As FieldTypes.ReferenceField

		Private myFieldsToCopy() As Field

		''' <summary>
		''' Parallel arrays filled by the constructors or Init; index i pairs a master-table field
		''' name with the current-table field that receives its value.
		''' </summary>
		Private myMasterFieldNames() As String
		Private myParentFieldNames() As String

	End Class

	Public Class CopyFromDateTimeIntoToDateTime
		Inherits FieldBasedBusinessRuleBase

		Public Sub New(ByVal fromField As FieldTypes.DateTimeField, ByVal toField As FieldTypes.DateTimeField)
			MyBase.New(fromField, toField)
			If fromField Is Nothing Then
				Throw New ArgumentNullException("fromField")
			End If
			If toField Is Nothing Then
				Throw New ArgumentNullException("toField")
			End If

			Me.ToField = toField
		End Sub

		Public Overrides Sub Action(ByVal args As MiraRex.ApplicationCreator.FieldBasedBusinessRuleBase.ActionArgs)
			Dim value As Object = args.NewValue
			' check to see that the source has a value
			If Not Convert.IsDBNull(value) Then
				' the source's datatype is checked by the assignment to a dateTime
				Dim dt As DateTime = DirectCast(value, DateTime)
				' Only a value with a time of day after midnight is carried over; a pure date at
				' 00:00:00 leaves ToField unchanged.
				If dt.TimeOfDay.Ticks > 0 Then
					Dim o As Object = Me(args.Row, Me.ToField)
					' ToField is set when it is empty or earlier, so it only ever moves forward: a
					' from value of 10:30 with a to value of 09:00 sets it to 10:30, while a to
					' value of 11:00 stays.
					If Convert.IsDBNull(o) OrElse DirectCast(o, DateTime) < dt Then
						Me(args.Row, Me.ToField) = dt
					End If
				End If
			End If
		End Sub

		Public ReadOnly Property ToField As FieldTypes.DateTimeField

	End Class
End Namespace
