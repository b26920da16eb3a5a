''' <summary>
''' Base class for classes that represent a datarow of a typed datatable.
''' </summary>
Public MustInherit Class DataGateRowBase
    Implements Utilities.Collections.IUniqueProperty(Of Guid), Utilities.Collections.IParented(Of DataGateAccessorBase)
    Private myBaseRow As DataRow
    Private myAccessor As DataGateAccessorBase
    ''' <summary>
    ''' Holds the ID captured in Delete. Guid.Empty means none was captured.
    ''' </summary>
    Private mySavedId As Guid
    ''' <summary>
    ''' By default every written value is checked at once against the field's settings.
    ''' </summary>
    Private myFieldValueCheckMode As DataGateRowFieldValueCheckMode = DataGateRowFieldValueCheckMode.Immediately
    ''' <summary>
    ''' Cache of the row found per supplement select view, reused until cleared.
    ''' </summary>
    Private mySupplementalRowBySupplementProcedure As New Dictionary(Of Procedure, DataRow)
    ''' <summary>
    ''' Cache of the built query per supplement select view, reused with only the ID condition
    ''' updated.
    ''' </summary>
    Private myQueriesBySupplementProcedure As New Dictionary(Of Procedure, AdHocAnalysis.QueryDefinition)

    ''' <summary>
    ''' Leaves BaseRow unset. It must be assigned through the Friend setter before any field access.
    ''' </summary>
    Protected Friend Sub New()
        ' no stuff here.
    End Sub


    Protected Sub New(ByVal row As DataRow)
        myBaseRow = row
    End Sub

    ''' <summary>
    ''' Sets or retrieves when values written to fields are checked against the field's settings.
    ''' </summary>
    Public Property FieldValueCheckMode() As DataGateRowFieldValueCheckMode
        Get
            Return myFieldValueCheckMode
        End Get
        Set(value As DataGateRowFieldValueCheckMode)
            myFieldValueCheckMode = value
        End Set
    End Property

    ''' <summary>
    ''' Sets or retrieves the value of the data stored in the underlying <see cref="DataRow"/>.
    ''' </summary>
    ''' <param name="field">The field object which that is represented by the corresponding <see cref="DataColumn"/> instance.</param>
    ''' <returns>The value stored for the given field in the default version.</returns>
    ''' <remarks>When writing the value it depends on <see cref="FieldValueCheckMode"/> whether the value is immediately checked against the field's settings.
    ''' If the check fails an <see cref="ArgumentException"/> is thrown.</remarks>
    Protected Default Property FieldValue(ByVal field As Field) As Object
        Get
            Return BaseRow(field.Name)
        End Get
        Set(ByVal value As Object)
            Dim errorMessage As String
            Select Case FieldValueCheckMode
                Case DataGateRowFieldValueCheckMode.Immediately
                    errorMessage = field.GetValueErrorMessage(value)
                Case DataGateRowFieldValueCheckMode.ImmediatelyExceptDBNull
                    ' In this mode DBNull passes unchecked, so a required field can be cleared and
                    ' filled in later. Any other value is still checked.
                    If Convert.IsDBNull(value) Then
                        errorMessage = String.Empty
                    Else
                        errorMessage = field.GetValueErrorMessage(value)
                    End If
                Case Else
                    errorMessage = String.Empty
            End Select
            ' An empty message means the value passed, or was not checked in the current mode.
            If errorMessage.Length > 0 Then Throw New ArgumentException(errorMessage, field.Name)
            ' Only a differing value is written, so writing back the value the row already holds
            ' leaves the row untouched.
            If Not Field.AreValuesEqual(value, BaseRow(field.Name)) Then
                BaseRow(field.Name) = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Retrieves the value of the <paramref name="rowVersion"/> for the underlying <see cref="DataRow"/>.
    ''' </summary>
    ''' <param name="field">The field object which that is represented by the corresponding <see cref="DataColumn"/> instance.</param>
    ''' <param name="rowVersion">The version of the data to retrieve.</param>
    ''' <returns>The stored value in the wanted version for the given field.</returns>
    ''' <remarks>
    ''' This method does not have counterpart for setting the value because value can not be directly set for any version other than current version.
    ''' When the retrieved value represents a null ('Nothing' in VB.Net or 'null' in C#/Java)
    ''' value the methods returns <see cref="DBNull.Value"/>.</remarks>
    Protected Default ReadOnly Property FieldValue(ByVal field As Field, ByVal rowVersion As DataRowVersion) As Object
        Get
            Return BaseRow(field.Name, rowVersion)
        End Get
    End Property

    ''' <summary>
    ''' Provides public untyped access to field values.
    ''' </summary>
    Public Overloads Property UntypedFieldValue(ByVal field As Field) As Object
        Get
            Return UntypedFieldValue(field, DataRowVersion.Default)
        End Get
        Set(value As Object)
            If (field Is Nothing) Then Throw New ArgumentNullException("field")
            If Not field.Parent Is myAccessor.Table Then Throw New ArgumentException("field must belong to the table to which this row belongs.")
            ' Nothing is stored as DBNull, so the check and the comparison in FieldValue see the
            ' null form the row holds.
            If value Is Nothing Then value = DBNull.Value
            Me.FieldValue(field) = value
        End Set
    End Property

    Public ReadOnly Property HasVersion(ByVal rowVersion As DataRowVersion) As Boolean
        Get
            Return BaseRow.HasVersion(rowVersion)
        End Get
    End Property


    ''' <summary>
    ''' Provides public untyped access to field values.
    ''' </summary>
    Public Overloads ReadOnly Property UntypedFieldValue(ByVal field As Field, ByVal rowVersion As DataRowVersion) As Object
        Get
            If (field Is Nothing) Then Throw New ArgumentNullException("field")
            ' The table check is skipped while the row has no accessor. The setter above has no
            ' such guard.
            If Not myAccessor Is Nothing AndAlso Not field.Parent Is myAccessor.Table Then Throw New ArgumentException("field must belong to the table to which this row belongs.")
            Return Me.FieldValue(field, rowVersion)
        End Get
    End Property

    ''' <summary>
    ''' Gets the value of a field as formatted according to the current regional settings and the format settings of the given field.
    ''' </summary>
    Public Function FormatFieldValue(ByVal field As Field) As String
        Dim value As Object = UntypedFieldValue(field)
        ' Without an accessor or context, the value is formatted without a transaction and
        ' restriction setting.
        If Parent Is Nothing OrElse Parent.Context Is Nothing Then
            Return field.FormatValue(value)
        Else
            Return field.FormatValue(Parent.Context.Transaction, Parent.IgnoreArbitraryRestrictions, value)
        End If
    End Function

    ''' <summary>
    ''' Gets a value of a field that comes from a supplemental select view.
    ''' </summary>
    ''' <exception cref="System.ArgumentException">
    ''' Thrown when <paramref name="supplementFieldName"/> doesn't name a field in a <see cref="SupplementFieldView"/>
    ''' the table has.
    ''' </exception>
    Public Function GetUntypedSupplementFieldValue(ByVal supplementFieldName As String) As Object
        Dim svForField As SupplementFieldView = Nothing
        Dim svField As Field = Nothing
        ' The first supplement view whose result fields contain the name is used. Later views with
        ' the same field name are never consulted.
        For Each sv In Parent.Table.SupplementFieldViews
            svField = sv.ResultFields(supplementFieldName)
            If svField IsNot Nothing Then
                svForField = sv
                Exit For
            End If
        Next
        If svField Is Nothing Then Throw New ArgumentException("There is no SupplementFieldView with a result field with the given supplementFieldName.")
        Return GetSupplementalFieldValue(svForField.SelectView, supplementFieldName)
    End Function

    ''' <summary>
    ''' Gets a value of a field that comes from a supplemental select view.
    ''' </summary>
    ''' <exception cref="System.ArgumentException">
    ''' Thrown when <paramref name="supplementField"/> is not a field the table has supplement select views for that provide that
    ''' given field as result field.
    ''' </exception>
    Public Function GetUntypedSupplementFieldValue(ByVal supplementField As Field) As Object
        ' The first view listing this field wins.
        For Each sv In Parent.Table.SupplementFieldViews
            If sv.ResultFields.Contains(supplementField) Then Return GetSupplementalFieldValue(sv.SelectView, supplementField.Name)
        Next
        Throw New ArgumentException("There is no SupplementFieldView with the given supplementField as result field.")
    End Function

    ''' <summary>
    ''' Gets a value of a field that comes from a supplemental select view formatted according to the current regional settings
    ''' and the format settings of the <see cref="Field"/> instance of the given supplement field name.
    ''' </summary>
    Public Function FormatSupplementFieldValue(ByVal supplementFieldName As String) As String
        Dim svForField As SupplementFieldView = Nothing
        Dim svField As Field = Nothing
        For Each sv In Parent.Table.SupplementFieldViews
            svField = sv.ResultFields(supplementFieldName)
            If svField IsNot Nothing Then
                svForField = sv
                Exit For
            End If
        Next
        If svField Is Nothing Then Throw New ArgumentException("There is no SupplementFieldView with a result field with the given supplementFieldName.")
        Dim value As Object = GetSupplementalFieldValue(svForField.SelectView, supplementFieldName)
        If Parent Is Nothing Then
            Return svField.FormatValue(value)
        Else
            Return svField.FormatValue(Parent.Context.Transaction, value)
        End If
    End Function

    Private Function CheckAndGetFieldFromFieldName(ByVal fieldName As String) As Field
        If String.IsNullOrEmpty(fieldName) Then Throw New ArgumentNullException("fieldName")
        Dim field As Field = Parent.Table.Fields(fieldName)
        If field Is Nothing Then Throw New ArgumentException("The table '" & Parent.Table.Name & "' doesn't contain a field named '" & fieldName & "'.")
        Return field
    End Function

    ''' <summary>
    ''' Provides public untyped access to field values.
    ''' </summary>
    Public Overloads Property UntypedFieldValue(ByVal fieldName As String) As Object
        Get
            Return UntypedFieldValue(fieldName, DataRowVersion.Default)
        End Get
        Set(value As Object)
            Me.FieldValue(CheckAndGetFieldFromFieldName(fieldName)) = value
        End Set
    End Property


    ''' <summary>
    ''' Provides public untyped access to field values.
    ''' </summary>
    Public Overloads ReadOnly Property UntypedFieldValue(ByVal fieldName As String, ByVal rowVersion As DataRowVersion) As Object
        Get
            Return Me.FieldValue(CheckAndGetFieldFromFieldName(fieldName), rowVersion)
        End Get
    End Property

    ''' <summary>
    ''' Reads the given version. A DBNull value falls back to the field default when the field is a
    ''' DefaultableField with a default.
    ''' </summary>
    Protected Function GetTypedValue(Of T)(ByVal field As Field, ByVal rowVersion As DataRowVersion) As T
        Dim value As Object = Me.FieldValue(field, rowVersion)
        Dim defaultableField As DefaultableField = TryCast(field, DefaultableField)
        ' Without a default, DBNull goes on to CType. T must therefore accept DBNull, or the
        ' caller must use the overload with nullValue.
        If Convert.IsDBNull(value) AndAlso defaultableField IsNot Nothing AndAlso defaultableField.HasDefault Then
            Return CType(defaultableField.UntypedDefaultValue, T)
        Else
            Return CType(value, T)
        End If
    End Function

    Protected Function GetTypedValue(Of T)(ByVal field As Field, ByVal rowVersion As DataRowVersion, ByVal nullValue As T) As T
        Dim value As Object = Me.FieldValue(field, rowVersion)
        If Convert.IsDBNull(value) Then
            Return nullValue
        Else
            Return CType(value, T)
        End If
    End Function

    Protected Function GetTypedValue(Of T)(ByVal field As Field) As T
        Return GetTypedValue(Of T)(field, DataRowVersion.Default)
    End Function


    Protected Function GetTypedValue(Of T)(ByVal field As Field, ByVal nullValue As T) As T
        Dim Value As Object = Me.FieldValue(field, DataRowVersion.Default)
        If Convert.IsDBNull(Value) Then
            Return nullValue
        Else
            Return CType(Value, T)
        End If
    End Function

    ''' <summary>
    ''' DBNull becomes an empty Nullable. Any other value is cast to T.
    ''' </summary>
    Protected Function GetNullableValue(Of T As Structure)(ByVal field As Field) As Nullable(Of T)
        Return GetNullableValue(Of T)(field, DataRowVersion.Default)
    End Function

    Protected Function GetNullableValue(Of T As Structure)(ByVal field As Field, ByVal rowVersion As DataRowVersion) As Nullable(Of T)
        Dim value As Object = Me.FieldValue(field, rowVersion)
        If Convert.IsDBNull(value) Then
            Return Nothing
        Else
            Return New Nullable(Of T)(CType(value, T))
        End If
    End Function

    Protected Sub SetTypedValue(Of T)(ByVal field As Field, ByVal value As T)
        ' Only Nothing maps to DBNull. For a value type T this test is never true, so its value is
        ' always written as is.
        If value Is Nothing Then
            Me.FieldValue(field) = DBNull.Value
        Else
            Me.FieldValue(field) = value
        End If
    End Sub

    Protected Sub SetTypedValue(Of T)(ByVal field As Field, ByVal value As T, ByVal nullValue As T)
        ' A value equal to nullValue becomes DBNull only if the field is nullable or checks are
        ' not immediate. Otherwise the sentinel itself is written, so the immediate check does not
        ' reject a DBNull. Example: with nullValue 0, writing 0 to a non-nullable field in
        ' Immediately mode stores 0.
        If (value Is Nothing OrElse ((field.IsNullable OrElse Me.FieldValueCheckMode <> DataGateRowFieldValueCheckMode.Immediately) AndAlso value.Equals(nullValue))) Then
            Me.FieldValue(field) = DBNull.Value
        Else
            Me.FieldValue(field) = value
        End If
    End Sub

    Protected Function ConvertToRich(Of TPoor, TRich)(ByVal field As Field, ByVal value As TPoor) As TRich
        ' The field must implement IDataGateRichTyped with exactly these two types, or the cast
        ' throws.
        Return CType(field, IDataGateRichTyped(Of TPoor, TRich)).ConvertToRich(value)
    End Function

    Protected Function ConvertToPoor(Of TPoor, TRich)(ByVal field As Field, ByVal value As TRich) As TPoor
        Return CType(field, IDataGateRichTyped(Of TPoor, TRich)).ConvertToPoor(value)
    End Function

    ''' <summary>
    ''' Gets the data row this business object wraps.
    ''' </summary>
    Public Property BaseRow() As DataRow
        Get
            Return myBaseRow
        End Get
        Friend Set(ByVal value As DataRow)
            myBaseRow = value
        End Set
    End Property

    ''' <summary>
    ''' The ID is saved before deleting because a deleted row has no Default version to read it
    ''' from. Afterwards UniquePropertyValue returns this saved value, so the row keeps its key in
    ''' collections that index by it.
    ''' </summary>
    Public Sub Delete()
        If mySavedId = Guid.Empty Then
            mySavedId = UniquePropertyValue
        End If
        BaseRow.Delete()
    End Sub


    Public ReadOnly Property RowState() As DataRowState
        Get
            Return BaseRow.RowState
        End Get
    End Property

    <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1004:GenericMethodsShouldProvideTypeParameter")> _
    Protected Function GetChildren(Of TChildRow As {DataGateRowBase, New}, TChildAccessor As {DataGateAccessor(Of TChildRow), New})(ByVal reference As FieldTypes.ReferenceField) As ObjectModel.Collection(Of TChildRow)
        If reference Is Nothing Then Throw New ArgumentNullException("reference")
        Dim da As New DataAccessorTypes.DetailTableAccessor(reference)
        Dim result As New ObjectModel.Collection(Of TChildRow)
        da.IgnoreArbitraryRestrictions = Parent.IgnoreArbitraryRestrictions
        ' Loads the detail rows whose reference points at this row's ID. The child accessor is
        ' only fetched when at least one row came back.
        If da.LoadData(Parent.Context.Transaction, True, UniquePropertyValue) > 0 Then
            Dim childAcessor As TChildAccessor = Parent.Context.EnsureAccessor(Of TChildAccessor)(reference.Parent)
            For Each row As DataRow In da.FirstTable.Rows
                ' A child already held by the accessor is returned as it is, so its pending edits
                ' are not overwritten by the freshly loaded values.
                Dim childRow As TChildRow = childAcessor.Rows(CType(row("ID"), Guid))
                If childRow Is Nothing Then
                    childRow = childAcessor.NewRow()
                    ' The loaded values are copied into a new row of the child accessor's table.
                    childRow.BaseRow.ItemArray = row.ItemArray
                    childAcessor.AddRow(childRow)
                    ' This is accepted after AddRow, so the loaded row sits in the table as
                    ' Unchanged rather than Added and is not inserted again on save.
                    childRow.BaseRow.AcceptChanges()
                End If
                result.Add(childRow)
            Next
        End If
        Return result
    End Function

    <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1004:GenericMethodsShouldProvideTypeParameter")> _
    Protected Function GetChild(Of TChildRow As {DataGateRowBase, New}, TChildAccessor As {DataGateAccessor(Of TChildRow), New})(ByVal reference As FieldTypes.ReferenceField) As TChildRow
        If reference Is Nothing Then Throw New ArgumentNullException("reference")
        ' One-to-many references are refused here. For a 1:1 reference the first loaded child is
        ' returned, or Nothing if there is none.
        If reference.Type = ApplicationCreator.FieldTypes.ReferenceField.ReferenceType.OneToMany Then Throw New InvalidOperationException("GetChild is only valid for 1:1 children.")
        Dim children As ObjectModel.Collection(Of TChildRow) = GetChildren(Of TChildRow, TChildAccessor)(reference)
        If children.Count = 0 Then Return Nothing Else Return children(0)
    End Function

    Protected Function GetParent(Of TParentRow As {DataGateRowBase, New}, TParentAccessor As {DataGateAccessor(Of TParentRow), New})(ByVal parentTable As Table, ByVal key As Guid?) As TParentRow
        If parentTable Is Nothing Then Throw New ArgumentNullException("parentTable")
        ' A missing key or Guid.Empty returns Nothing without touching the accessor.
        If key.HasValue AndAlso key.Value <> Guid.Empty Then
            Dim parentAccessor As TParentAccessor = Parent.Context.EnsureAccessor(Of TParentAccessor)(parentTable)
            Return parentAccessor.Find(key.Value)
        Else
            Return Nothing
        End If
    End Function

    Public Sub CallFieldBasedBusinessRules()
        myAccessor.CallFieldBasedBusinessRules(BaseRow)
    End Sub

    Public Function CheckData(ByVal includeWarnings As Boolean) As DataCheckResult
        Return myAccessor.CheckRowDataIsValid(BaseRow, includeWarnings)
    End Function

    Public Function GetDataErrorMessage(ByVal includeWarnings As Boolean) As String
        ' The check's return value is discarded. The message is taken from the row's RowError
        ' after the check.
        myAccessor.CheckRowDataIsValid(BaseRow, includeWarnings)
        Return BaseRow.RowError
    End Function

    ''' <summary>
    ''' Gets a short textual description of this row.
    ''' </summary>
    Public Function RowDescription() As String
        Return RowDescription(Nothing)
    End Function

    ''' <summary>
    ''' Gets a short textual description of this row.
    ''' </summary>
    ''' <param name="fieldToSkip">A field for which no text shall be generated.</param>
    Public Function RowDescription(ByVal fieldToSkip As Field) As String
        ' Without an accessor, restrictions count as not ignored.
        Dim ignoreRestrictions As Boolean = If(Parent Is Nothing, False, Parent.IgnoreArbitraryRestrictions)
        If Parent Is Nothing OrElse Parent.Context Is Nothing Then
            Return myAccessor.Table.RowDescriptionByEditView(Nothing, ignoreRestrictions, BaseRow, fieldToSkip)
        Else
            Return myAccessor.Table.RowDescriptionByEditView(Parent.Context.Transaction, ignoreRestrictions, BaseRow, fieldToSkip)
        End If
    End Function

    ''' <summary>
    ''' Clears the supplemental field cache.
    ''' </summary>
    Public Sub ClearSupplementalFieldValueCache()
        ' Only the cached rows are dropped. The cached query definitions are kept and reused.
        mySupplementalRowBySupplementProcedure.Clear()
    End Sub

    ''' <summary>
    ''' The found row is cached per select view until ClearSupplementalFieldValueCache. The query
    ''' definition is cached per view and never cleared, because only its ID condition changes
    ''' between calls.
    ''' </summary>
    Private Function GetSupplementalFieldValue(ByVal supplementalSelectView As Procedure, ByVal fieldName As String) As Object
        Dim row As DataRow
        Dim supplementalView As SupplementFieldView = Parent.Table.SupplementFieldViews(supplementalSelectView)
        If mySupplementalRowBySupplementProcedure.ContainsKey(supplementalSelectView) Then
            row = mySupplementalRowBySupplementProcedure(supplementalSelectView)
        Else
            Dim queryDefinition As AdHocAnalysis.QueryDefinition
            Dim idCondition As AdHocAnalysis.EqualsCondition
            If myQueriesBySupplementProcedure.ContainsKey(supplementalSelectView) Then
                queryDefinition = myQueriesBySupplementProcedure(supplementalSelectView)
                ' Conditions(0) is the EqualsCondition added on the ID field when the query was
                ' built below.
                idCondition = CType(queryDefinition.Root.FieldInfos("ID").Conditions(0), AdHocAnalysis.EqualsCondition)
            Else
                queryDefinition = New AdHocAnalysis.QueryDefinition(Parent.Table, False)
                queryDefinition.AllowAllFields = True
                ' The query ignores arbitrary restrictions and allows all fields, so the lookup
                ' does not depend on the caller's restrictions.
                queryDefinition.IgnoreArbitraryRestrictions = True
                idCondition = New AdHocAnalysis.EqualsCondition()
                queryDefinition.Root.FieldInfos.Add("ID").Conditions.Add(idCondition)
                For Each field As Field In supplementalView.ResultFields
                    Dim fieldInfoQueryDefintition As AdHocAnalysis.FieldInfo = queryDefinition.Root.FieldInfos.Add(field.Name)
                    fieldInfoQueryDefintition.DisplayValue = True
                    fieldInfoQueryDefintition.AliasName = field.Name
                Next
                myQueriesBySupplementProcedure(supplementalSelectView) = queryDefinition
            End If
            ' The ID is set on every run, so a reused query always filters by this row's current
            ' ID.
            idCondition.Value = UniquePropertyValue
            Dim result As DataTable = queryDefinition.LoadData(Parent.Context.Transaction)
            ' An empty result is not cached, so the next call queries again.
            If result.Rows.Count = 0 Then
                row = Nothing
            Else
                row = result.Rows(0)
                mySupplementalRowBySupplementProcedure(supplementalSelectView) = row
            End If
        End If
        If row Is Nothing Then
            ' With no matching row, the field's default is returned if it has one, otherwise
            ' DBNull.
            Dim defaultableField As DefaultableField = TryCast(supplementalView.ResultFields(fieldName), DefaultableField)
            If defaultableField IsNot Nothing AndAlso defaultableField.HasDefault Then
                Return defaultableField.UntypedDefaultValue
            End If
            Return DBNull.Value
        Else
            Return row(fieldName)
        End If
    End Function

    ''' <summary>
    ''' DBNull gives Nothing, which is the default value of T for value types. For example, an
    ''' Integer field with no value yields 0.
    ''' </summary>
    Protected Function GetSupplementalFieldValue(Of T)(ByVal supplementalSelectView As Procedure, ByVal fieldName As String) As T
        Dim value As Object = GetSupplementalFieldValue(supplementalSelectView, fieldName)
        If Convert.IsDBNull(value) Then
            Return Nothing
        Else
            Return CType(value, T)
        End If
    End Function

    Protected Function GetSupplementalFieldValue(Of T)(ByVal supplementalSelectView As Procedure, ByVal fieldName As String, ByVal nullValue As T) As T
        Dim value As Object = GetSupplementalFieldValue(supplementalSelectView, fieldName)
        If Convert.IsDBNull(value) Then
            Return nullValue
        Else
            Return CType(value, T)
        End If
    End Function

    Protected Function GetNullableSupplementalFieldValue(Of T As Structure)(ByVal supplementalSelectView As Procedure, ByVal fieldName As String) As Nullable(Of T)
        Dim value As Object = GetSupplementalFieldValue(supplementalSelectView, fieldName)
        If Convert.IsDBNull(value) Then
            Return Nothing
        Else
            Return New Nullable(Of T)(CType(value, T))
        End If
    End Function

    Public Event UniquePropertyChanging As EventHandler(Of Utilities.Collections.UniquePropertyChangingEventArgs(Of Guid)) Implements Utilities.Collections.IUniqueProperty(Of Guid).UniquePropertyChanging
    Public Event UniquePropertyChanged As EventHandler Implements Utilities.Collections.IUniqueProperty(Of Guid).UniquePropertyChanged

    Protected Sub OnUniquePropertyChanging(ByVal e As Utilities.Collections.UniquePropertyChangingEventArgs(Of System.Guid)) Implements Utilities.Collections.IUniqueProperty(Of System.Guid).OnUniquePropertyChanging
        RaiseEvent UniquePropertyChanging(Me, e)
    End Sub

    Protected Sub OnUniquePropertyChanged(ByVal e As System.EventArgs) Implements Utilities.Collections.IUniqueProperty(Of System.Guid).OnUniquePropertyChanged
        RaiseEvent UniquePropertyChanged(Me, e)
    End Sub

#Region "MiraRex.Utilities.Collections.IUniqueProperty"
    Public ReadOnly Property UniquePropertyValue() As System.Guid Implements Utilities.Collections.IUniqueProperty(Of System.Guid).UniquePropertyValue
        Get
            ' Guid.Empty in mySavedId means the row has not been deleted through Delete, so the ID
            ' is read live from the row.
            If mySavedId = Guid.Empty Then
                ' A deleted row has only an Original version, so the ID is read from there when
                ' Default is missing. A DBNull ID gives Guid.Empty.
                Dim value As Object = BaseRow("ID", If(BaseRow.HasVersion(DataRowVersion.Default), DataRowVersion.Default, DataRowVersion.Original))
                If Convert.IsDBNull(value) Then
                    Return Guid.Empty
                Else
                    Return CType(value, Guid)
                End If
            Else
                Return mySavedId
            End If
        End Get
    End Property
#End Region

    <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1819:PropertiesShouldNotReturnArrays")> _
    Public ReadOnly Property TS() As Byte()
        Get
            ' DBNull yields Nothing here instead of reaching CType.
            Dim timeStamp As Byte() = GetTypedValue(Of Byte())(myAccessor.Table.TimeStampedField, DataRowVersion.Default, Nothing)
            If timeStamp Is Nothing Then Return Nothing
            ' A copy is returned, so callers that change the array do not change the array held by
            ' the row.
            Return CType(timeStamp.Clone(), Byte())
        End Get
    End Property

    Public Event ParentChanged As EventHandler Implements Utilities.Collections.IParented(Of DataGateAccessorBase).ParentChanged

    Protected Sub OnParentChanged(ByVal e As System.EventArgs) Implements Utilities.Collections.IParented(Of DataGateAccessorBase).OnParentChanged
        RaiseEvent ParentChanged(Me, e)
    End Sub

#Region "MiraRex.Utilities.Collections.IParented(Of DataGateAccessorBase)"
    <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes")> _
    Private Property Parent() As DataGateAccessorBase Implements Utilities.Collections.IParented(Of DataGateAccessorBase).Parent
        Get
            Return myAccessor
        End Get
        Set(ByVal value As DataGateAccessorBase)
            ' ParentChanged is raised only when the accessor actually changes.
            If Not value Is myAccessor Then
                myAccessor = value
                OnParentChanged(EventArgs.Empty)
            End If
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Invokes runtime calculators with the specified activation for the current row only.
    ''' </summary>
    ''' <param name="invocations">The type of calculations to invoke.</param>
    ''' <remarks>
    ''' Only calculators of the specified <see paramref="invocations"/> bound to this exact row will be invoked. If other
    ''' rows are affected and their calculator should use the same activation, you need to call their <see cref="InvokeRuntimeCalculators"/>
    ''' methods as well.
    ''' </remarks>
    Public Sub InvokeRuntimeCalculators(ByVal invocations As RuntimeCalculatorInvocations)
        ' Only calculators bound to this row run. Rows affected elsewhere need their own call.
        Parent.InvokeRuntimeCalculators(invocations, Me)
    End Sub

    ''' <summary>
    ''' Gets a short textual description of this object. You can override and enhance this method.
    ''' </summary>
    ''' <remarks>
    ''' You can call me.DataGateRowBase.ToString() in your derived method to find out the runtime type of the
    ''' row.
    ''' </remarks>
    <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
    Public Overrides Function ToString() As String
        ' This yields the runtime type name, which keeps the result useful when the description
        ' fails.
        Dim result As String = MyBase.ToString()
        ' RowDescription can throw, for example when the row has no accessor. The failure is
        ' written into the text instead, so ToString itself never throws from there.
        Try
            Dim rowDescVal As String = Me.RowDescription
            result &= ": " & rowDescVal
        Catch ex As Exception
            result &= "(RowDescription failed: " & ex.Message & ")"
        End Try
        Return result
    End Function
End Class
