' Fills a person's address text column for existing rows with one SQL Server UPDATE statement, and
' registers a matching field-based business rule on the table that owns the gender field. An
' abstract base class stores the gender, name, title, flag and target fields and offers helpers
' that append COALESCE-wrapped concatenation fragments to a StringBuilder. Each concrete class
' opens its statement with a CASE on the gender column that yields a German salutation word, then
' appends its optional title and name parts in its own order. A title can come straight from a
' string column or, when a reference field is supplied, from a subquery into that reference's
' master table.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SqlServer
Imports System.Text
Imports System.Diagnostics.CodeAnalysis

Namespace UpdateActions
	Public MustInherit Class AddPersonAddressRuleBase
		Inherits UpdateActionBase

		''' <summary>
		''' Takes the database definition as the third ancestor of the gender field's table;
		''' DirectCast throws if that ancestor is not a DatabaseDefinition. This overload leaves
		''' both title reference fields Nothing, so subclasses read titles directly from columns of
		''' the same table.
		''' </summary>
		Protected Sub New(ByVal genderField As FieldTypes.GenderField, ByVal givenNameField As StringField,
			ByVal surnameField As StringField, ByVal titleNotBelongingToNameDefaultField As StringField,
			ByVal titleNotBelongingToNameFemaleField As StringField, ByVal titleBelongingToNameDefaultField As StringField,
			ByVal titleBelongingToNameFemaleField As StringField, ByVal constructAddressAutomaticallyField As BooleanField,
			ByVal personAddressField As StringField)
			MyBase.New(DirectCast(genderField.Parent.Parent.Parent, DatabaseDefinition))

			Me._GenderField = genderField
			Me._GivenNameField = givenNameField
			Me._SurnameField = surnameField
			Me._TitleNotBelongingToNameDefaultField = titleNotBelongingToNameDefaultField
			Me._TitleNotBelongingToNameFemaleField = titleNotBelongingToNameFemaleField
			Me._TitleBelongingToNameDefaultField = titleBelongingToNameDefaultField
			Me._TitleBelongingToNameFemaleField = titleBelongingToNameFemaleField
			Me._ConstructAddressAutomaticallyField = constructAddressAutomaticallyField
			Me._PersonAddressField = personAddressField
		End Sub

		''' <summary>
		''' Same as the other constructor but also stores the title reference fields; either may
		''' still be Nothing, in which case the matching title is read from the plain column instead
		''' of through the reference.
		''' </summary>
		Protected Sub New(ByVal genderField As FieldTypes.GenderField, ByVal givenNameField As StringField,
			ByVal surnameField As StringField, ByVal titleNotBelongingToNameReferenceField As ReferenceField,
			ByVal titleNotBelongingToNameDefaultField As StringField, ByVal titleNotBelongingToNameFemaleField As StringField,
			ByVal titleBelongingToNameReferenceField As ReferenceField, ByVal titleBelongingToNameDefaultField As StringField,
			ByVal titleBelongingToNameFemaleField As StringField, ByVal constructAddressAutomaticallyField As BooleanField,
			ByVal personAddressField As StringField)
			MyBase.New(DirectCast(genderField.Parent.Parent.Parent, DatabaseDefinition))

			Me._GenderField = genderField
			Me._GivenNameField = givenNameField
			Me._SurnameField = surnameField
			Me._TitleNotBelongingToNameReferenceField = titleNotBelongingToNameReferenceField
			Me._TitleNotBelongingToNameDefaultField = titleNotBelongingToNameDefaultField
			Me._TitleNotBelongingToNameFemaleField = titleNotBelongingToNameFemaleField
			Me._TitleBelongingToNameReferenceField = titleBelongingToNameReferenceField
			Me._TitleBelongingToNameDefaultField = titleBelongingToNameDefaultField
			Me._TitleBelongingToNameFemaleField = titleBelongingToNameFemaleField
			Me._ConstructAddressAutomaticallyField = constructAddressAutomaticallyField
			Me._PersonAddressField = personAddressField
		End Sub

		Protected ReadOnly Property GenderField() As GenderField
			Get
				Return Me._GenderField
			End Get
		End Property

		Protected ReadOnly Property GivenNameField() As StringField
			Get
				Return Me._GivenNameField
			End Get
		End Property

		Protected ReadOnly Property SurnameField() As StringField
			Get
				Return Me._SurnameField
			End Get
		End Property

		Protected ReadOnly Property TitleNotBelongingToNameReferenceField() As ReferenceField
			Get
				Return Me._TitleNotBelongingToNameReferenceField
			End Get
		End Property

		Protected ReadOnly Property TitleNotBelongingToNameDefaultField() As StringField
			Get
				Return Me._TitleNotBelongingToNameDefaultField
			End Get
		End Property

		Protected ReadOnly Property TitleNotBelongingToNameFemaleField() As StringField
			Get
				Return Me._TitleNotBelongingToNameFemaleField
			End Get
		End Property

		Protected ReadOnly Property TitleBelongingToNameReferenceField() As ReferenceField
			Get
				Return Me._TitleBelongingToNameReferenceField
			End Get
		End Property

		Protected ReadOnly Property TitleBelongingToNameDefaultField() As StringField
			Get
				Return Me._TitleBelongingToNameDefaultField
			End Get
		End Property

		Protected ReadOnly Property TitleBelongingToNameFemaleField() As StringField
			Get
				Return Me._TitleBelongingToNameFemaleField
			End Get
		End Property

		Protected ReadOnly Property ConstructAddressAutomaticallyField() As BooleanField
			Get
				Return Me._ConstructAddressAutomaticallyField
			End Get
		End Property

		Protected ReadOnly Property PersonAddressField() As StringField
			Get
				Return Me._PersonAddressField
			End Get
		End Property

		''' <summary>
		''' Appends " + COALESCE(column, N'')" so a NULL column adds an empty string rather than
		''' turning the whole concatenation NULL. The fragment starts with " + ", so it must follow
		''' an expression already in the builder. A Nothing field appends nothing.
		''' </summary>
		<SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters")>
        Protected Sub AppendField(ByVal sb As StringBuilder, ByVal field As StringField)
            If field IsNot Nothing Then
                sb.Append(String.Format(" + COALESCE({0}, N'')", SqlScriptCreator.GetFieldName(field, False, True)))
            End If
        End Sub

		''' <summary>
		''' The blank sits inside COALESCE, so it disappears together with a NULL value: 'Dr.'
		''' yields ' Dr.', NULL yields ''. An empty-string column still yields a single blank.
		''' </summary>
		<SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters")>
		Protected Sub AppendBlankPrefixedField(ByVal sb As StringBuilder, ByVal field As StringField)
			If field IsNot Nothing Then
                sb.Append(String.Format(" + COALESCE(N' ' + {0}, N'')", SqlScriptCreator.GetFieldName(field, False, True)))
			End If
		End Sub

		''' <summary>
		''' Reads the title through a scalar subquery that matches the master table's primary key
		''' against the reference column of the current row. If no master row matches, the subquery
		''' is NULL and COALESCE turns the fragment into ''. Nothing is appended unless both
		''' reference and field are set.
		''' </summary>
		Protected Sub AppendBlankPrefixedField(ByVal sb As StringBuilder, ByVal reference As ReferenceField, ByVal field As StringField)
			If (reference IsNot Nothing) AndAlso (field IsNot Nothing) Then
				sb.Append(String.Format(" + COALESCE(N' ' + (SELECT {0} FROM {1} WHERE {2} = {3}), N'')",
                    SqlScriptCreator.GetFieldName(field, False, True), SqlScriptCreator.GetNativeTableName(reference.MasterTable),
                    SqlScriptCreator.GetFieldName(reference.MasterTable.PrimaryKeyField, False, True), SqlScriptCreator.GetFieldName(reference, True, True)))
			End If
		End Sub

		''' <summary>
		''' Mirror of the prefixed variant: the blank follows the value, so 'Hans' yields 'Hans '
		''' and NULL yields ''. This lets the next part be appended without its own leading blank.
		''' </summary>
		<SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters")>
        Protected Sub AppendBlankPostfixedField(ByVal sb As StringBuilder, ByVal field As StringField)
            If field IsNot Nothing Then
                sb.Append(String.Format(" + COALESCE({0} + N' ', N'')", SqlScriptCreator.GetFieldName(field, False, True)))
            End If
        End Sub

		''' <summary>
		''' Postfix form of the subquery lookup. Only the field is checked for Nothing, so the
		''' reference is dereferenced unconditionally. The caller in this file reaches it only in
		''' the branch where the reference is set.
		''' </summary>
		Protected Sub AppendBlankPostfixedField(ByVal sb As StringBuilder, ByVal reference As ReferenceField, ByVal field As StringField)
			If field IsNot Nothing Then
				sb.Append(String.Format(" + COALESCE((SELECT {0} FROM {1} WHERE {2} = {3}) + N' ', N'')",
					SqlScriptCreator.GetFieldName(field, False, True), SqlScriptCreator.GetNativeTableName(reference.MasterTable),
					SqlScriptCreator.GetFieldName(reference.MasterTable.PrimaryKeyField, False, True), SqlScriptCreator.GetFieldName(reference, True, True)))
			End If
		End Sub

		''' <summary>
		''' Any of these may be Nothing: subclasses pass Nothing for parts their address format does
		''' not use, and the append helpers skip Nothing fields.
		''' </summary>
		Private _GenderField As GenderField
		Private _GivenNameField As StringField
		Private _SurnameField As StringField
		Private _TitleNotBelongingToNameReferenceField As ReferenceField
		Private _TitleNotBelongingToNameDefaultField As StringField
		Private _TitleNotBelongingToNameFemaleField As StringField
		Private _TitleBelongingToNameReferenceField As ReferenceField
		Private _TitleBelongingToNameDefaultField As StringField
		Private _TitleBelongingToNameFemaleField As StringField
		Private _ConstructAddressAutomaticallyField As BooleanField
		Private _PersonAddressField As StringField
	End Class

	''' <summary>
	''' Builds a one-line salutation from gender, an optional name-bound title and the surname.
	''' </summary>
	Public Class AddBuildPersonAddressRule
		Inherits AddPersonAddressRuleBase

		Public Sub New(ByVal genderField As FieldTypes.GenderField, ByVal surnameField As FieldTypes.StringField,
			ByVal titleBelongingToNameDefaultField As FieldTypes.StringField, ByVal titleBelongingToNameFemaleField As FieldTypes.StringField,
			ByVal constructAddressAutomaticallyField As FieldTypes.BooleanField, ByVal personAddressField As FieldTypes.StringField)
			' Given name and both non-name title fields are passed as Nothing because the
			' salutation does not use them.
			MyBase.New(genderField, Nothing, surnameField, Nothing, Nothing, titleBelongingToNameDefaultField, titleBelongingToNameFemaleField,
				constructAddressAutomaticallyField, personAddressField)

			' Registers the runtime counterpart of this rule on the gender field's table, handing
			' it the same fields that were stored in the base class.
			genderField.Parent.FieldBasedBusinessRules.Add(New FieldBasedBusinessRuleTypes.BuildPersonAddress(Me.GenderField, Me.SurnameField,
					titleBelongingToNameDefaultField, titleBelongingToNameFemaleField, Me.ConstructAddressAutomaticallyField, Me.PersonAddressField))
		End Sub

		Public Sub New(ByVal genderField As FieldTypes.GenderField, ByVal surnameField As FieldTypes.StringField,
			ByVal titleBelongingToNameReferenceField As FieldTypes.ReferenceField, ByVal titleBelongingToNameDefaultField As FieldTypes.StringField,
			ByVal titleBelongingToNameFemaleField As FieldTypes.StringField, ByVal constructAddressAutomaticallyField As FieldTypes.BooleanField,
			ByVal personAddressField As FieldTypes.StringField)
			' Reference overload: the non-name title reference and its columns stay Nothing, and
			' the name-bound title is looked up through the given reference.
			MyBase.New(genderField, Nothing, surnameField, Nothing, Nothing, Nothing, titleBelongingToNameReferenceField,
				titleBelongingToNameDefaultField, titleBelongingToNameFemaleField, constructAddressAutomaticallyField, personAddressField)

			genderField.Parent.FieldBasedBusinessRules.Add(New FieldBasedBusinessRuleTypes.BuildPersonAddress(Me.GenderField, Me.SurnameField,
					titleBelongingToNameReferenceField, titleBelongingToNameDefaultField, titleBelongingToNameFemaleField,
					Me.ConstructAddressAutomaticallyField, Me.PersonAddressField))
		End Sub

		''' <summary>
		''' Example: gender 1, title 'Dr.', surname 'Meier' gives 'Sehr geehrte Frau' + ' Dr.' + '
		''' Meier' = 'Sehr geehrte Frau Dr. Meier'. A gender value other than 0 or 1 makes the CASE
		''' NULL, and under SQL Server's default null concatenation the whole address becomes NULL.
		''' The statement has no WHERE clause, so it rewrites the column in every row.
		''' </summary>
		Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String
			Dim sb As New StringBuilder(String.Format("UPDATE {0} SET {1} = CASE {2} WHEN 0 THEN N'Sehr geehrter Herr' WHEN 1 THEN 'Sehr geehrte Frau' END",
					SqlScriptCreator.GetTableSource(Me.GenderField.Parent, ISqlServerCondition.FieldSource.NativeTable),
					SqlScriptCreator.GetFieldName(Me.PersonAddressField, False, True),
					SqlScriptCreator.GetFieldName(Me.GenderField, False, True)))
			' With no reference, the title is read from the table's own column; otherwise it is
			' read through the master table subquery.
			If Me.TitleBelongingToNameReferenceField Is Nothing Then
				AppendBlankPrefixedField(sb, Me.TitleBelongingToNameDefaultField)
			Else
				AppendBlankPrefixedField(sb, Me.TitleBelongingToNameReferenceField, Me.TitleBelongingToNameDefaultField)
			End If
			AppendBlankPrefixedField(sb, Me.SurnameField)
			sb.Append(";"c)

			Return sb.ToString
		End Function
	End Class

	''' <summary>
	''' Builds a two-line letter address: the salutation word and a title not bound to the name, a
	''' line break, then a name-bound title, the given name and the surname.
	''' </summary>
	Public Class AddBuildLetterAddressRule
		Inherits AddPersonAddressRuleBase

		Public Sub New(ByVal genderField As FieldTypes.GenderField, ByVal givenNameField As FieldTypes.StringField, ByVal surnameField As FieldTypes.StringField,
			ByVal titleNotBelongingToNameDefaultField As FieldTypes.StringField, ByVal titleNotBelongingToNameFemaleField As FieldTypes.StringField,
			ByVal titleBelongingToNameDefaultField As FieldTypes.StringField, ByVal titleBelongingToNameFemaleField As FieldTypes.StringField,
			ByVal constructAddressAutomaticallyField As BooleanField, ByVal personAddressField As FieldTypes.StringField)
			MyBase.New(genderField, givenNameField, surnameField, titleNotBelongingToNameDefaultField, titleNotBelongingToNameFemaleField,
				titleBelongingToNameDefaultField, titleBelongingToNameFemaleField, constructAddressAutomaticallyField, personAddressField)

			' Registers the letter-address business rule on the gender field's table, using the
			' same fields that were stored in the base class.
			genderField.Parent.FieldBasedBusinessRules.Add(New FieldBasedBusinessRuleTypes.BuildLetterAddress(Me.GenderField, Me.GivenNameField,
					Me.SurnameField, titleNotBelongingToNameDefaultField, titleNotBelongingToNameFemaleField,
					titleBelongingToNameDefaultField, titleBelongingToNameFemaleField, Me.ConstructAddressAutomaticallyField, Me.PersonAddressField))
		End Sub

		Public Sub New(ByVal genderField As FieldTypes.GenderField, ByVal givenNameField As FieldTypes.StringField, ByVal surnameField As FieldTypes.StringField,
			ByVal titleNotBelongingToNameReferenceField As FieldTypes.ReferenceField, ByVal titleNotBelongingToNameDefaultField As FieldTypes.StringField,
			ByVal titleNotBelongingToNameFemaleField As FieldTypes.StringField, ByVal titleBelongingToNameReferenceField As FieldTypes.ReferenceField,
			ByVal titleBelongingToNameDefaultField As FieldTypes.StringField, ByVal titleBelongingToNameFemaleField As FieldTypes.StringField,
			ByVal constructAddressAutomaticallyField As BooleanField, ByVal personAddressField As FieldTypes.StringField)
			' Passes every field on to the base class, including both reference fields, which may
			' each be Nothing.
			MyBase.New(genderField, givenNameField, surnameField, titleNotBelongingToNameReferenceField, titleNotBelongingToNameDefaultField,
				titleNotBelongingToNameFemaleField, titleBelongingToNameReferenceField, titleBelongingToNameDefaultField,
				titleBelongingToNameFemaleField, constructAddressAutomaticallyField, personAddressField)

			genderField.Parent.FieldBasedBusinessRules.Add(New FieldBasedBusinessRuleTypes.BuildLetterAddress(Me.GenderField, Me.GivenNameField,
					Me.SurnameField, titleNotBelongingToNameReferenceField, titleNotBelongingToNameDefaultField, titleNotBelongingToNameFemaleField,
					titleBelongingToNameReferenceField, titleBelongingToNameDefaultField, titleBelongingToNameFemaleField,
					Me.ConstructAddressAutomaticallyField, Me.PersonAddressField))
		End Sub

		''' <summary>
		''' Example: gender 0, non-name title 'Prof.', name title 'Dr.', given name 'Hans', surname
		''' 'Schulz' gives 'Herrn Prof.', then CRLF, then 'Dr. Hans Schulz'. A NULL surname leaves a
		''' trailing blank after the given name. As with the salutation rule, every row is updated.
		''' </summary>
		Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String
			Dim sb As New StringBuilder(String.Format("UPDATE {0} SET {1} = CASE {2} WHEN 0 THEN N'Herrn' WHEN 1 THEN 'Frau' END",
				SqlScriptCreator.GetTableSource(Me.GenderField.Parent, ISqlServerCondition.FieldSource.NativeTable),
				SqlScriptCreator.GetFieldName(Me.PersonAddressField, False, True),
				SqlScriptCreator.GetFieldName(Me.GenderField, False, True)))
			If Me.TitleNotBelongingToNameReferenceField Is Nothing Then
				AppendBlankPrefixedField(sb, Me.TitleNotBelongingToNameDefaultField)
			Else
				AppendBlankPrefixedField(sb, Me.TitleNotBelongingToNameReferenceField, Me.TitleNotBelongingToNameDefaultField)
			End If
			' Inserts a literal carriage return and line feed into the stored value. This
			' separates the salutation line from the name line.
			sb.Append(" + CHAR(13) + CHAR(10)")
			If Me.TitleBelongingToNameReferenceField Is Nothing Then
				' Postfixed forms are used here so each part ends with its own blank; the surname,
				' appended last, needs no separator.
				AppendBlankPostfixedField(sb, Me.TitleBelongingToNameDefaultField)
			Else
				AppendBlankPostfixedField(sb, Me.TitleBelongingToNameReferenceField, Me.TitleBelongingToNameDefaultField)
			End If
			AppendBlankPostfixedField(sb, Me.GivenNameField)
			' No blank is added because the preceding fragments already end with one.
			AppendField(sb, Me.SurnameField)
			sb.Append(";"c)

			Return sb.ToString
		End Function
	End Class
End Namespace
