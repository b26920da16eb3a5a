' Rules that enable, disable, reset or fill form fields when a watched field changes. Some rules
' read a column of the row that a watched reference field points to, and others test the watched
' field's own new value. Each rule overrides Action, which receives the new value, the edited row,
' a row cache and a connector, and then calls base helpers that switch the needed fields' controls
' on or off or write their values. Several constructors also register a companion row-based rule
' on the watched field's table that resets the same fields.
Imports MiraRex.Utilities
Imports MiraRex.Utilities.Collections
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace FieldBasedBusinessRuleTypes

    ''' <summary>
    ''' Base for rules that look at one column of the row that a watched reference field points to,
    ''' rather than at the reference value itself.
    ''' </summary>
    Public MustInherit Class ReferencedFieldDependentRuleBase
        Inherits ReferencedRowDependentRuleBase

        ''' <summary>
        ''' The column in the referenced table whose value drives the rule. It is fixed at
        ''' construction and checked to belong to that table.
        ''' </summary>
        Private myFieldInReferencedTable As Field

        ''' <summary>
        ''' Shared constructor step. It runs after the base constructor because it reads
        ''' WatchedField, which the base sets.
        ''' </summary>
        Private Sub NewInternal(ByVal fieldInReferencedTable As Field)
            ' The column's table must be the reference field's master table, or the rule would
            ' read a column that the referenced row does not have. Any mismatch stops construction
            ' with an exception.
            If Not fieldInReferencedTable.Parent Is CType(WatchedField, ReferenceField).MasterTable Then Throw New ArgumentNullException("fieldInReferencedTable must belong to the field referenced by the watched field.")
            myFieldInReferencedTable = fieldInReferencedTable
        End Sub

        Protected Sub New(ByVal watchedReferenceField As ReferenceField, ByVal checkNullability As Boolean, ByVal fieldInReferencedTable As Field, ByVal neededFields() As Field)
            MyBase.New(watchedReferenceField, checkNullability, neededFields)
            NewInternal(fieldInReferencedTable)
        End Sub

        ''' <summary>
        ''' Builds the watched reference field instead of taking it. neededFields must not be empty,
        ''' and the table of its first element must hold a reference to the table that owns
        ''' fieldInReferencedTable.
        ''' </summary>
        Protected Sub New(ByVal fieldInReferencedTable As BooleanField, ByVal neededFields() As Field)
            ' This overload always passes checkNullability as True.
            MyBase.New(neededFields(0).Parent.FindReferenceField(fieldInReferencedTable.Parent), True, neededFields)
            NewInternal(fieldInReferencedTable)
        End Sub

        Public ReadOnly Property FieldInReferencedTable() As Field
            Get
                Return myFieldInReferencedTable
            End Get
        End Property

        ''' <summary>
        ''' Finds the referenced row through GetReferencedRow using the reference value, then reads
        ''' this rule's column from that row by name.
        ''' </summary>
        Protected Function GetReferencedFieldValue(ByVal rowCache As ReadOnlyRowCache, ByVal newValue As Object) As Object
            Dim rowInReferencedTable As DataRow = GetReferencedRow(rowCache, newValue)
            ' Nothing here means no referenced row was found. Callers tell this apart from a
            ' DBNull column value.
            If rowInReferencedTable Is Nothing Then Return Nothing
            Return rowInReferencedTable(myFieldInReferencedTable.Name)
        End Function

    End Class

    ''' <summary>
    ''' Enables or disables fields according to a Boolean column in the referenced row.
    ''' </summary>
    Public Class BooleanFieldInReferencedTableEnablesFields
        Inherits ReferencedFieldDependentRuleBase

        ''' <summary>
        ''' Only this overload lets the caller choose the null behaviour and whether a companion
        ''' reset rule is created.
        ''' </summary>
        Public Sub New(ByVal watchedReferenceField As ReferenceField, ByVal nullMeansDisable As Boolean, ByVal fieldInReferencedTable As BooleanField, ByVal trueMeansEnable As Boolean, ByVal fieldsToEnableOrDisable() As Field, ByVal createRowBasedBusinessRuleForSettingDisabledFieldsToNull As Boolean)
            MyBase.New(watchedReferenceField, False, fieldInReferencedTable, fieldsToEnableOrDisable)
            _NullMeansDisable = nullMeansDisable
            _TrueMeansEnable = trueMeansEnable
            ' The companion rule is added to the row-based rules of the watched field's own table,
            ' with the same Boolean column, polarity and fields. It is always given True as its
            ' fourth argument, whatever nullMeansDisable is.
            If createRowBasedBusinessRuleForSettingDisabledFieldsToNull Then
                watchedReferenceField.Parent.RowBasedBusinessRules.Add(New RowBasedBusinessRuleTypes.BooleanFieldInReferencedTableResetsFields(watchedReferenceField, True, fieldInReferencedTable, trueMeansEnable, fieldsToEnableOrDisable))
            End If
        End Sub

        ''' <summary>
        ''' This overload and the next always treat a null reference as disable and always register
        ''' the companion reset rule. The watched reference field is derived from the first field to
        ''' control.
        ''' </summary>
        Public Sub New(ByVal fieldInReferencedTable As BooleanField, ByVal trueMeansEnableFalseMeansDisableAndReset As Boolean, ByVal fieldsToEnableOrDisableAndReset As Field())
            MyBase.New(fieldInReferencedTable, fieldsToEnableOrDisableAndReset)
            _NullMeansDisable = True
            _TrueMeansEnable = trueMeansEnableFalseMeansDisableAndReset
            ' WatchedField is only set after MyBase.New has run, so the companion rule is created
            ' here rather than before.
            WatchedField.Parent.RowBasedBusinessRules.Add(New RowBasedBusinessRuleTypes.BooleanFieldInReferencedTableResetsFields(CType(WatchedField, ReferenceField), True, fieldInReferencedTable, trueMeansEnableFalseMeansDisableAndReset, fieldsToEnableOrDisableAndReset))
        End Sub

        ''' <summary>
        ''' Looks up the column by name in referencedTable and casts it to BooleanField. The named
        ''' field must exist and be Boolean.
        ''' </summary>
        Public Sub New(ByVal referencedTable As Table, ByVal booleanFieldNameInReferencedTable As String, ByVal trueMeansEnableFalseMeansDisableAndReset As Boolean, ByVal fieldsToEnableOrDisableAndReset As Field())
            MyBase.New(CType(referencedTable.Fields(booleanFieldNameInReferencedTable), BooleanField), fieldsToEnableOrDisableAndReset)
            _NullMeansDisable = True
            _TrueMeansEnable = trueMeansEnableFalseMeansDisableAndReset
            WatchedField.Parent.RowBasedBusinessRules.Add(New RowBasedBusinessRuleTypes.BooleanFieldInReferencedTableResetsFields(CType(WatchedField, ReferenceField), True, CType(FieldInReferencedTable, BooleanField), trueMeansEnableFalseMeansDisableAndReset, fieldsToEnableOrDisableAndReset))
        End Sub

        ''' <summary>
        ''' A null reference follows NullMeansDisable. Otherwise the referenced Boolean decides.
        ''' </summary>
        Public Overrides Sub Action(ByVal args As FieldBasedBusinessRuleBase.ActionArgs)
            If Convert.IsDBNull(args.NewValue) Then
                If NullMeansDisable Then
                    DisableNeededFieldControls(args.Connector)
                Else
                    EnableNeededFieldControls(args.Connector)
                End If
            Else
                Dim fieldValue As Object = GetReferencedFieldValue(args.RowCache, args.NewValue)
                ' Missing row, DBNull and a value unequal to TrueMeansEnable all disable. For
                ' example, with TrueMeansEnable False, a referenced False enables and a referenced
                ' True disables.
                If fieldValue Is Nothing OrElse Convert.IsDBNull(fieldValue) OrElse CBool(fieldValue) <> TrueMeansEnable Then
                    DisableNeededFieldControls(args.Connector)
                Else
                    EnableNeededFieldControls(args.Connector)
                End If
            End If
        End Sub

        Public ReadOnly Property NullMeansDisable As Boolean

        Public ReadOnly Property TrueMeansEnable As Boolean

    End Class

    ''' <summary>
    ''' Enables or disables fields depending on whether the referenced row's column equals any value
    ''' in a given list.
    ''' </summary>
    Public Class ValuesInReferencedTableEnablesFields
        Inherits ReferencedFieldDependentRuleBase

        Private myNullMeansDisable As Boolean
        Private myValuesMeanEnable As Boolean
        Private myResetDisabledFields As Boolean
        Private myValues() As Object
        ''' <summary>
        ''' Validates the options and stores them. It also optionally registers a companion
        ''' row-based reset rule.
        ''' </summary>
        Private Sub NewInternal(ByVal watchedReferenceField As ReferenceField, ByVal nullMeansDisable As Boolean, ByVal fieldInReferencedTable As Field, ByVal values() As Object, ByVal valuesMeanEnable As Boolean, ByVal resetDisabledFields As Boolean, ByVal createRowBasedBusinessRuleForSettingDisabledFieldsToNull As Boolean, ByVal fieldsToEnableOrDisable() As Field)
            If values Is Nothing OrElse values.Length = 0 Then Throw New ArgumentNullException("values")
            ' resetDisabledFields nulls fields inside Action, and the companion rule resets them
            ' at row level. Only one of the two mechanisms may be chosen.
            If resetDisabledFields And createRowBasedBusinessRuleForSettingDisabledFieldsToNull Then Throw New ArgumentException("Using resetFields and createRowBasedBusinessRuleForSettingDisabledFieldsToNull together doesn't make sense.")
            myNullMeansDisable = nullMeansDisable
            myValues = values
            myValuesMeanEnable = valuesMeanEnable
            myResetDisabledFields = resetDisabledFields
            If createRowBasedBusinessRuleForSettingDisabledFieldsToNull Then
                ' The companion rule is given Not valuesMeanEnable, so it reacts in the opposite
                ' sense from this rule's enable test. Values that disable here are the ones that
                ' reset there.
                watchedReferenceField.Parent.RowBasedBusinessRules.Add(New RowBasedBusinessRuleTypes.ValuesInReferencedTableResetsFields(watchedReferenceField, True, fieldInReferencedTable, values, Not valuesMeanEnable, fieldsToEnableOrDisable))
            End If
        End Sub

        Public Sub New(ByVal watchedReferenceField As ReferenceField, ByVal nullMeansDisable As Boolean, ByVal fieldInReferencedTable As Field, ByVal values() As Object, ByVal valuesMeanEnable As Boolean, ByVal resetDisabledFields As Boolean, ByVal createRowBasedBusinessRuleForSettingDisabledFieldsToNull As Boolean, ByVal ParamArray fieldsToEnableOrDisable() As Field)
            MyBase.New(watchedReferenceField, False, fieldInReferencedTable, fieldsToEnableOrDisable)
            NewInternal(watchedReferenceField, nullMeansDisable, fieldInReferencedTable, values, valuesMeanEnable, resetDisabledFields, createRowBasedBusinessRuleForSettingDisabledFieldsToNull, fieldsToEnableOrDisable)
        End Sub

        ''' <summary>
        ''' Single-value form. It wraps the value in a one-element array so both overloads share
        ''' NewInternal.
        ''' </summary>
        Public Sub New(ByVal watchedReferenceField As ReferenceField, ByVal nullMeansDisable As Boolean, ByVal fieldInReferencedTable As Field, ByVal value As Object, ByVal valuesMeanEnable As Boolean, ByVal resetDisabledFields As Boolean, ByVal createRowBasedBusinessRuleForSettingDisabledFieldsToNull As Boolean, ByVal ParamArray fieldsToEnableOrDisable() As Field)
            MyBase.New(watchedReferenceField, False, fieldInReferencedTable, fieldsToEnableOrDisable)
            NewInternal(watchedReferenceField, nullMeansDisable, fieldInReferencedTable, New Object() {value}, valuesMeanEnable, resetDisabledFields, createRowBasedBusinessRuleForSettingDisabledFieldsToNull, fieldsToEnableOrDisable)
        End Sub

        ''' <summary>
        ''' When resetting is on, the fields are set to null before their controls are disabled, in
        ''' both the null-reference branch and the no-match branch.
        ''' </summary>
        Public Overrides Sub Action(ByVal args As FieldBasedBusinessRuleBase.ActionArgs)
            If Convert.IsDBNull(args.NewValue) Then
                If myNullMeansDisable Then
                    If myResetDisabledFields Then SetNeededFieldsNull(args.Row)
                    DisableNeededFieldControls(args.Connector)
                Else
                    EnableNeededFieldControls(args.Connector)
                End If
            Else
                Dim fieldValue As Object = GetReferencedFieldValue(args.RowCache, args.NewValue)
                ' This reads as (no match found) = myValuesMeanEnable. With values {1, 2} and
                ' valuesMeanEnable True, a referenced 3 gives True = True and disables, while a
                ' referenced 2 gives False = True and enables. With valuesMeanEnable False, a
                ' match disables instead.
                If myValues.Where(Function(value As Object) Field.AreValuesEqual(value, fieldValue)).Count = 0 = myValuesMeanEnable Then
                    If myResetDisabledFields Then SetNeededFieldsNull(args.Row)
                    DisableNeededFieldControls(args.Connector)
                Else
                    EnableNeededFieldControls(args.Connector)
                End If
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Writes a fixed value into the needed fields when the referenced row's column matches, or
    ''' fails to match, a list of triggering values.
    ''' </summary>
    Public Class ValuesInReferencedTableSetValue
        Inherits ReferencedFieldDependentRuleBase

        Private myTriggeringValues() As Object
        Private myNullReferenceMeansSet As Boolean
        Private myValuesMeanSet As Boolean
        Private myValueToSet As Object
        ''' <summary>
        ''' Rejects an empty list, Nothing entries, a Nothing valueToSet and an empty or
        ''' Nothing-containing fieldsToSet. Checks run after the base constructor has already
        ''' received fieldsToSet.
        ''' </summary>
        Private Sub NewInternal(ByVal nullReferenceMeansSet As Boolean, ByVal triggeringValues() As Object, ByVal valuesMeanSet As Boolean, ByVal valueToSet As Object, ByVal ParamArray fieldsToSet() As Field)
            If triggeringValues Is Nothing OrElse triggeringValues.Length = 0 Then Throw New ArgumentNullException("values")
            If triggeringValues.Where(Function(value) value Is Nothing).Count > 0 Then Throw New ArgumentException("triggeringValues must not contain Nothing.")
            If valueToSet Is Nothing Then Throw New ArgumentNullException("valueToSet")
            If fieldsToSet Is Nothing OrElse fieldsToSet.Length = 0 Then Throw New ArgumentNullException("fieldsToSet")
            If fieldsToSet.Where(Function(field) field Is Nothing).Count > 0 Then Throw New ArgumentNullException("fieldsToSet must not contain Nothing.")
            myTriggeringValues = triggeringValues
            myNullReferenceMeansSet = nullReferenceMeansSet
            myValuesMeanSet = valuesMeanSet
            myValueToSet = valueToSet
        End Sub

        Public Sub New(ByVal watchedReferenceField As ReferenceField, ByVal nullReferenceMeansSet As Boolean, ByVal fieldInReferencedTable As Field, ByVal triggeringValues() As Object, ByVal valuesMeanSet As Boolean, ByVal valueToSet As Object, ByVal ParamArray fieldsToSet() As Field)
            ' The fields to set double as the base's needed fields, which SetNeededFieldsToValue
            ' writes to.
            MyBase.New(watchedReferenceField, False, fieldInReferencedTable, fieldsToSet)
            NewInternal(nullReferenceMeansSet, triggeringValues, valuesMeanSet, valueToSet, fieldsToSet)
        End Sub

        ''' <summary>
        ''' Single-value form. It wraps triggeringValue in a one-element array.
        ''' </summary>
        Public Sub New(ByVal watchedReferenceField As ReferenceField, ByVal nullReferenceMeansSet As Boolean, ByVal fieldInReferencedTable As Field, ByVal triggeringValue As Object, ByVal valuesMeanSet As Boolean, ByVal valueToSet As Object, ByVal ParamArray fieldsToSet() As Field)
            MyBase.New(watchedReferenceField, False, fieldInReferencedTable, fieldsToSet)
            NewInternal(nullReferenceMeansSet, New Object() {triggeringValue}, valuesMeanSet, valueToSet, fieldsToSet)
        End Sub

        ''' <summary>
        ''' This rule only ever writes values. When its condition is false, it leaves the fields as
        ''' they are.
        ''' </summary>
        Public Overrides Sub Action(ByVal args As FieldBasedBusinessRuleBase.ActionArgs)
            If Not Convert.IsDBNull(args.NewValue) Then
                Dim fieldValue As Object = GetReferencedFieldValue(args.RowCache, args.NewValue)
                ' This reads as (match found) = myValuesMeanSet. With triggering {"A"} and
                ' valuesMeanSet False, a referenced "B" gives False = False, so the fields are
                ' set. A referenced "A" leaves them unchanged.
                If myTriggeringValues.Where(Function(value As Object) Field.AreValuesEqual(value, fieldValue)).Count <> 0 = myValuesMeanSet Then SetNeededFieldsToValue(args.Row, myValueToSet)
            ElseIf myNullReferenceMeansSet Then
                SetNeededFieldsToValue(args.Row, myValueToSet)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Template for rules whose enable decision depends only on the watched field's new value.
    ''' Subclasses supply the test through FieldsShouldBeEnabled.
    ''' </summary>
    Public MustInherit Class FieldValueEnablesFieldsRuleBase
        Inherits FieldBasedBusinessRuleBase

        ''' <summary>
        ''' Returns True to enable the needed fields and False to disable them.
        ''' </summary>
        Protected MustOverride Function FieldsShouldBeEnabled(ByVal args As ActionArgs) As Boolean

        Protected Sub New(ByVal watchedField As Field, ByVal controlledField As Field)
            MyBase.New(watchedField, controlledField)
        End Sub

        Protected Sub New(ByVal watchedField As Field, ByVal controlledFields() As Field)
            MyBase.New(watchedField, controlledFields)
        End Sub

        Public Overrides Sub Action(ByVal args As ActionArgs)
            If FieldsShouldBeEnabled(args) Then
                ' Null fields get their default value before their controls are enabled, and focus
                ' then moves to the first needed field.
                SetNullNeededFieldsToDefaultValue(args.Row)
                EnableNeededFieldControls(args.Connector)
                SetFocusToFirstNeededField(args.Connector)
            Else
                ' Disabling leaves the field values in place. No reset happens here.
                DisableNeededFieldControls(args.Connector)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Enables or disables fields according to whether the watched field is null.
    ''' </summary>
    Public Class NullFieldEnablesFields
        Inherits FieldValueEnablesFieldsRuleBase

        Public Sub New(ByVal watchedField As Field, ByVal nullEnablesNotNullDisables As Boolean, ByVal controlledField As Field)
            MyBase.New(watchedField, controlledField)
            _NullEnablesNotNullDisables = nullEnablesNotNullDisables
        End Sub

        Public Sub New(ByVal watchedField As Field, ByVal nullEnablesNotNullDisables As Boolean, ByVal controlledFields() As Field)
            MyBase.New(watchedField, controlledFields)
            _NullEnablesNotNullDisables = nullEnablesNotNullDisables
        End Sub

        Public ReadOnly Property NullEnablesNotNullDisables As Boolean

        Protected Overrides Function FieldsShouldBeEnabled(ByVal args As FieldBasedBusinessRuleBase.ActionArgs) As Boolean
            ' With NullEnablesNotNullDisables True, a DBNull new value enables and any other value
            ' disables. With it False, the outcome is reversed.
            Return Convert.IsDBNull(args.NewValue) = NullEnablesNotNullDisables
        End Function

    End Class

    ''' <summary>
    ''' Enables or disables fields according to whether the watched field equals one triggering
    ''' value.
    ''' </summary>
    Public Class FieldValueEnablesFields
        Inherits FieldValueEnablesFieldsRuleBase

        Public Sub New(ByVal watchedField As Field, ByVal triggeringValue As Object, ByVal valueEnablesField As Boolean, ByVal ParamArray fieldsToEnable() As Field)
            MyBase.New(watchedField, fieldsToEnable)
            ' Nothing is refused because equality is tested against the new value, where null
            ' arrives as DBNull.
            If triggeringValue Is Nothing Then Throw New ArgumentNullException("triggeringValue")
            _TriggeringValue = triggeringValue
            _ValueEnablesField = valueEnablesField
        End Sub

        Public ReadOnly Property TriggeringValue As Object

        Public ReadOnly Property ValueEnablesField As Boolean

        Protected Overrides Function FieldsShouldBeEnabled(ByVal args As FieldBasedBusinessRuleBase.ActionArgs) As Boolean
            ' With TriggeringValue "X" and ValueEnablesField False, a new value of "X" gives True
            ' = False, so the fields are disabled. Any other value enables them.
            Return Field.AreValuesEqual(TriggeringValue, args.NewValue) = ValueEnablesField
        End Function

    End Class

End Namespace
