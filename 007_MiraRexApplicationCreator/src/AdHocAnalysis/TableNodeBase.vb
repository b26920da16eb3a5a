Option Explicit On
Option Strict On

Imports System
Imports System.Text
Imports System.Xml.Serialization
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SqlServer
Imports MiraRex.Utilities
Imports MiraRex.Utilities.Collections


Namespace AdHocAnalysis

	''' <summary>
	''' The derived node types are listed so the XML serializer can write and read nodes held as
	''' TableNodeBase. Nodes, table, field infos and fixed query are excluded from binary
	''' serialization.
	''' </summary>
	<Serializable(), _
	 XmlInclude(GetType(RootTableNode)), _
	 XmlInclude(GetType(ReferenceNodeBase)), _
	 XmlInclude(GetType(DetailReferenceNode)), _
	 XmlInclude(GetType(ParentReferenceNode))> _
	Public MustInherit Class TableNodeBase
		Implements IParented(Of TableNodeBase), IUniqueProperty(Of Table)

#Region " Private Instance Variables "

		<NonSerialized()> Private myNodes As New ReferenceTableNodeBaseCollection(Me)
		Private myParent As TableNodeBase
		<NonSerialized()> Private myTable As Table
		<NonSerialized()> Private myFieldInfos As New FieldInfoCollection(False, Me)
		<NonSerialized()> Private myFixedQuery As QueryDefinition


#End Region

#Region " Generic Information "

		Public ReadOnly Property SupportsDynamicFields() As Boolean

#End Region

#Region " AddParent Helper Function "

		' Determines whether the @ref can be added to my child nodes.
		Private Function MayReferenceBeAdded(ByVal [ref] As ReferenceField, ByVal toDetail As Boolean) As Boolean
			If Me.Parent Is Nothing Then
				' never check the root
				Return True
			ElseIf toDetail Then
				' no checks required a detail reference
				Return True
			Else
				' Every non-root node must be a ReferenceNodeBase; otherwise this cast throws.
				Dim refNode As ReferenceNodeBase = CType(Me, ReferenceNodeBase)
				If refNode.Reference Is Nothing Then
					Return True
				ElseIf refNode.Reference IsNot [ref] Then
					' reference differs from the current one
					Return True
				ElseIf TypeOf Me Is DetailReferenceNode Then
					' Because for detail references, the imported detail tables are direct children
					' of the detail reference node, the @ref is not allowed if the calling node is a detail
					' reference node and the @ref originates from the same table. For instance, the order
					' table could be added only once.
					If (Not [ref].Parent Is Nothing AndAlso [ref].Parent Is Me.Table) _
						 AndAlso ([ref].MasterTable Is Parent.Table) Then
						' reference originated from the same table
						Return False
					End If
					Return True
				Else
					Return True
				End If
			End If
		End Function

		' Adds @referencingField to the @validReferences as a "Parent" reference
		Private Sub AddParentReference(ByVal validReferences As ValidReferenceCollection, ByVal referencingField As Field)
			Dim referencingRef As ReferenceField = TryCast(referencingField, ReferenceField)
			If Not referencingRef Is Nothing Then
				' add as a "parent reference" if possible
				If MayReferenceBeAdded(referencingRef, False) Then _
					 validReferences.Add(New ValidReference(referencingRef.MasterTable, referencingRef, False))
			End If
		End Sub

#End Region

#Region " Dynamic Nesting "

		'---------------------------------------
		' Ensures that the valid references
		' is only filled which such references
		' which can still be added
		'---------------------------------------
		Private Sub SetValidReferences()
			Dim validReferences As New ValidReferenceCollection

			' A node without a query has no nesting limit. A node at MaxNestingLevel gets an empty
			' list: with a limit of 3, a node at level 3 offers no further references.
			If Me.Query Is Nothing OrElse Me.NestingLevel < Query.MaxNestingLevel Then
				For Each referencingRef As ReferenceField In Me.Table.FindDetailReferences(True)
					If Me.MayReferenceBeAdded(referencingRef, True) Then _
						 validReferences.Add(New ValidReference(referencingRef.Parent, referencingRef, True))
				Next

				' add all parent references
				For Each referencingField As Field In Me.Table.Fields
					' System fields are never offered as parent references; supplement and dynamic
					' fields are offered without this filter.
					If Not referencingField.IsSystemField Then
						Me.AddParentReference(validReferences, referencingField)
					End If
				Next
				For Each suppView As SupplementFieldView In Me.Table.SupplementFieldViews
					For Each referencingField As Field In suppView.ResultFields
						Me.AddParentReference(validReferences, referencingField)
					Next
				Next
				If Me.SupportsDynamicFields Then
					For Each dynSupp As DynamicFieldSupplementBase In Me.Table.DynamicFieldSupplements
						For Each dynField As DynamicField In dynSupp.GetDynamicFields()
							Me.AddParentReference(validReferences, dynField.Field)
						Next
					Next
				End If
			End If

			' The list is refilled in place rather than replaced, so holders of ValidReferences
			' keep seeing the current contents.
			Me.myNodes.ValidReferences.Clear()
			Me.myNodes.ValidReferences.AddRange(validReferences)
		End Sub

#End Region

#Region " Valid Field List Creation "

		Private Sub SetValidFieldInfos(ByVal resetFieldInfos As Boolean)
			If resetFieldInfos Then
				Me.myFieldInfos = New FieldInfoCollection(False, Me)
			End If

			' place all favorite fields first in the list
			Dim favoriteFields As New ItemReturningCollection(Of Field)

			' The primary key always comes first in the list.
			favoriteFields.Add(Me.Table.PrimaryKeyField)
			' all user fields
			For Each fld As Field In Me.Table.Fields
				' Without a query, only fields marked valid for interactive ad hoc queries are
				' offered.
				If (Not fld.IsSystemField) AndAlso (((Not Me.Query Is Nothing) AndAlso _
				 Me.Query.AllowAllFields) OrElse fld.IsValidForInteractiveAdHocQuery) Then
					favoriteFields.Add(fld)
				End If
			Next
			' all fields which are in a supplement field view
			For Each suppFieldView As SupplementFieldView In Me.Table.SupplementFieldViews
				For Each suppField As Field In suppFieldView.ResultFields
					favoriteFields.Add(suppField)
				Next
			Next
			' all templates of Me.Table.FindView.Supplements
			If Not Me.Table.FindView Is Nothing Then
				For Each findSupplement As FindViewSupplementBase In Me.Table.FindView.Supplements
					favoriteFields.Add(findSupplement.Template)
				Next
			End If
			If Me.SupportsDynamicFields Then
				For Each dynSupp As DynamicFieldSupplementBase In Me.Table.DynamicFieldSupplements
					For Each dynField As DynamicField In dynSupp.GetDynamicFields()
						favoriteFields.Add(dynField.Field)
					Next
				Next
			End If

			Me.myFieldInfos.ValidUniquePropertiesCollection = favoriteFields
		End Sub

#End Region

#Region "Parent change handling"

		' Resets the list of valid fields when the parent changes.
		Private Sub TableNodeBase_ParentChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ParentChanged
			' A new parent may bring a different query and AllowAllFields setting, so the allowed
			' fields are rebuilt for the whole subtree.
			Me.ResetValidFieldInfos()
		End Sub

#End Region

#Region " Constructor "

		'----------------------------------------------------------
		' NOTE: Serialization only works if an empty constructor
		' is present in the derived class.
		'----------------------------------------------------------
		Protected Sub New(ByVal table As Table, ByVal supportsDynamicFields As Boolean)
			If table Is Nothing Then
				Throw New ArgumentNullException("table")
			Else
				Me.myTable = table
			End If
			Me._SupportsDynamicFields = supportsDynamicFields

			Me.SetValidReferences()
			Me.SetValidFieldInfos(True)
		End Sub

		Protected Sub New(ByVal fixedQuery As QueryDefinition, ByVal table As Table)
			If table Is Nothing Then
				Throw New ArgumentNullException("table")
			Else
				Me.myFixedQuery = fixedQuery
				Me.myTable = table
			End If
			' @fixedQuery must not be Nothing; its SupportsDynamicFields value is read here.
			Me._SupportsDynamicFields = fixedQuery.SupportsDynamicFields

			Me.SetValidReferences()
			Me.SetValidFieldInfos(True)
		End Sub

		' parameterless constructor for serialization and cloning
		Protected Sub New()
			' No table is set here, so valid references and fields stay empty until Table or
			' TableName is assigned.
			Me._SupportsDynamicFields = QueryDefinition.ClonesShallSupportDynamicFields
		End Sub

#End Region

#Region "Nesting Level"

		'----------------------------------------------------------------------
		' Determines the nesting level of this node based on the parents.
		'----------------------------------------------------------------------
		Public ReadOnly Property NestingLevel() As Integer
			Get
				' The root is level 0, its children level 1. The parent chain is walked on every
				' call.
				Dim tmpLevel As Integer = 0
				Dim tmpNode As TableNodeBase = Me

				Do
					If Not tmpNode.Parent Is Nothing Then
						' I am not the root node.
						tmpLevel += 1
						tmpNode = tmpNode.Parent
					Else
						' I am at the root node.
						Exit Do
					End If
				Loop

				Return tmpLevel
			End Get
		End Property

#End Region

#Region "Query"

		' Returns the fixed query, otherwise the query of the parent.
		Public ReadOnly Property [Query]() As QueryDefinition
			Get
				' A fixed query takes precedence; otherwise the query is inherited from the
				' parent, and a non-root node without a parent has none.
				If Me.myFixedQuery Is Nothing Then
					If Me.Parent Is Nothing Then
						Return Nothing
					Else
						Return Me.Parent.Query
					End If
				Else
					Return Me.myFixedQuery
				End If
			End Get
		End Property

#End Region

#Region "Parent"

		Public Event ParentChanged As EventHandler Implements IParented(Of TableNodeBase).ParentChanged

		Public Sub OnParentChanged(ByVal e As EventArgs) Implements IParented(Of TableNodeBase).OnParentChanged
			If e Is Nothing Then Throw New ArgumentNullException("e")
			RaiseEvent ParentChanged(Me, e)
		End Sub

		<XmlIgnore()> _
		Public Property Parent() As TableNodeBase Implements IParented(Of TableNodeBase).Parent
			Get
				Return Me.myParent
			End Get
			Set(ByVal Value As TableNodeBase)
				' Reassigning the same parent does nothing and raises no event.
				If Not Object.ReferenceEquals(Value, Me.myParent) Then
					Me.myParent = Value
					' References are rebuilt before the event so handlers already see the query
					' and nesting level of the new parent.
					Me.SetValidReferences()
					Me.OnParentChanged(EventArgs.Empty)
				End If
			End Set
		End Property

		' determines whether the node @ref is not in the right hand side of 
		' @intendedParent.
		Public Function WouldBeValidChild(ByVal [ref] As ReferenceNodeBase, ByVal intendedParent As TableNodeBase) As Boolean
			If [ref] Is Nothing Then
				Throw New ArgumentNullException("ref")
			End If
			If intendedParent Is Nothing Then
				Throw New ArgumentNullException("intendedParent")
			End If
			' True only if neither the referencing table nor the master table of @ref is the table
			' of @intendedParent.
			Return (([ref].Reference.Parent IsNot intendedParent.Table) _
			 AndAlso ([ref].Reference.MasterTable IsNot intendedParent.Table))
		End Function

#End Region

#Region "Table"

		<XmlIgnore()> _
		Public Property Table() As Table
			Get
				Return Me.myTable
			End Get
			Set(ByVal Value As Table)
				' The table can be assigned only once. Changing is raised before the assignment
				' and Changed only after the reference and field lists are rebuilt.
				If Value Is Nothing Then
					Throw New ArgumentNullException("Table")
				ElseIf Not Me.myTable Is Nothing Then
					Throw New InvalidOperationException("Table can only be set once.")
				Else
					Me.OnUniquePropertyChanging(New UniquePropertyChangingEventArgs(Of Table)(Value))
					Me.myTable = Value

					' the referene field may have changed. Change the
					' valid reference field kind, accordingly.
					Me.SetValidReferences()
					' the valid fields may have changed.
					Me.SetValidFieldInfos(True)

					Me.OnUniquePropertyChanged(EventArgs.Empty)
				End If
			End Set
		End Property

		Public ReadOnly Property UniquePropertyValue() As Table Implements IUniqueProperty(Of Table).UniquePropertyValue
			Get
				Return Me.Table
			End Get
		End Property

		Public Property TableName() As String
			Get
				Return Me.myTable.Name
			End Get
			Set(ByVal value As String)
				If String.IsNullOrEmpty(value) Then
					Throw New ArgumentNullException("TableName")
				Else
					' Table is not written to XML, so the table is restored by name from the
					' application's database description.
					Me.Table = DefaultObjects.ApplicationDescription.Database.Tables(value)
				End If
			End Set
		End Property

		Public ReadOnly Property TableFriendlyName() As String
			Get
				Return Me.myTable.FriendlyName
			End Get
		End Property

		''' <summary>
		''' A node is used if any of its fields is used or any descendant node is used.
		''' </summary>
		Public Overridable ReadOnly Property IsUsed() As Boolean
			Get
				For Each fieldInfo As FieldInfo In Me.FieldInfos
					If fieldInfo.IsUsed Then
						Return True
					End If
				Next
				For Each node As TableNodeBase In Me.Nodes
					If node.IsUsed Then
						Return True
					End If
				Next

				Return False
			End Get
		End Property

#End Region

#Region "Nodes"

		Public ReadOnly Property Nodes() As ReferenceTableNodeBaseCollection
			Get
				Return Me.myNodes
			End Get
		End Property

#End Region

#Region "Field Info"

		Public ReadOnly Property FieldInfos() As FieldInfoCollection
			Get
				Return Me.myFieldInfos
			End Get
		End Property

#End Region

#Region " BuildCommandString "

		Protected Overridable Sub AddArbitraryRestrictionConditions(ByVal context As CommandBuilderContext, ByVal builder As ConditionBuilder)
			If Not context.IgnoreArbitraryRestrictions Then
				If context.UseLiteralValuesForParameters Then
					For Each argExpr As ArbitraryRestrictionExpression In Me.Table.ArbitraryRestrictionExpressions
						' The literal value is formatted through the primary key of the
						' restriction table, which must be a GuidField or the cast throws.
						builder.AddExpression(String.Format("{0}.{1} = {2}", _
						 context.GetTableAlias(Me), _
						 argExpr.FindViewField.Name, _
						 CType(argExpr.Restriction.Table.PrimaryKeyField, GuidField). _
							FormatValueForSqlServer(argExpr.Restriction.Value)))
					Next
				Else
					For Each argExpr As ArbitraryRestrictionExpression In Me.Table.ArbitraryRestrictionExpressions
						builder.AddExpression(String.Format("{0}.{1} = @{2}", _
						 context.GetTableAlias(Me), _
						 argExpr.FindViewField.Name, _
						 context.GetArbitraryRestrictionParameterName(argExpr.Restriction)))
					Next
				End If
			End If
		End Sub

		Private Function IsSupplementalReferenceNodeUsed(ByVal supplementalField As Field) As Boolean
			Dim suppRefField As ReferenceField = TryCast(supplementalField, ReferenceField)
			If suppRefField Is Nothing Then
				Return False
			Else
				' A supplement reference counts as used when its child node is used, even if the
				' field itself is not selected.
				Dim suppNode As TableNodeBase = Me.Nodes(suppRefField)
				Return (Not suppNode Is Nothing) AndAlso suppNode.IsUsed
			End If
		End Function

		' Defines the FROM clause of a SQL command.
		' In Context.FromBuilder, the join part is evaluated.
		Protected Sub BuildTableSource(ByVal context As CommandBuilderContext)
			Dim joins As Integer = 0
			Dim suppSelect As System.Text.StringBuilder = New StringBuilder
			Dim suppFrom As System.Text.StringBuilder = New StringBuilder
			Dim hasSuppSelects As Boolean

			suppFrom.Append(SqlScriptCreator.GetFindViewName(Me.Table.FindView))
			suppFrom.Append(" AS TT0")

			' prepend supplement field names (e.g. for SuppFieldX).
			For Each suppView As SupplementFieldView In Me.Table.SupplementFieldViews
				Dim joinNeeded As Boolean = False

				For Each supplementField As Field In suppView.ResultFields
					' check to see whether a left join is necessary at all
					If ((Not myFieldInfos.Contains(supplementField)) OrElse (Not myFieldInfos(supplementField).IsUsed)) _
					 AndAlso Not Me.IsSupplementalReferenceNodeUsed(supplementField) Then
						Continue For
					End If

					Dim spName As String = SqlScriptCreator.GetStoredProcedureName(suppView.SelectView)

					If Not joinNeeded Then
						' Each supplement view with at least one used field gets one join,
						' numbered in order: if view A is unused and view B is used, B becomes
						' TT1. A view is joined at most once, however many of its fields are used.
						joins += 1
						suppFrom.Append(" LEFT JOIN ")
						suppFrom.Append(spName)
						suppFrom.Append(" AS TT")
						suppFrom.Append(joins)
						suppFrom.Append(" ON ")
						suppFrom.Append("TT")
						suppFrom.Append(joins)
						suppFrom.Append(".")
						suppFrom.Append(suppView.PrimaryKeyFieldName)
						suppFrom.Append(" = ")
						suppFrom.Append("TT0.")
						suppFrom.Append(Me.Table.FindView.FindViewField(Me.Table.PrimaryKeyField).Name)

						joinNeeded = True
					End If

					If suppSelect.Length = 0 Then
						suppSelect.Append("TT0.*")
					End If

					suppSelect.Append(", TT")
					suppSelect.Append(joins)
					suppSelect.Append(".")
					' NOTE: Don't append the sql expression but the field name.
					' All the join logic is "hidden" in the view/stored procedure.
					suppSelect.Append(supplementField.Name)
				Next
			Next

			' adds all dynamic fields (they are view fields)
			If Me.SupportsDynamicFields Then
				For Each dynSupp As DynamicFieldSupplementBase In Me.Table.DynamicFieldSupplements
					For Each dynField As DynamicField In dynSupp.GetDynamicFields()
						Dim refInfo As FieldInfo = Me.FieldInfos(dynField.Field)
						If (Not refInfo Is Nothing AndAlso refInfo.IsUsed) _
						 OrElse Me.IsSupplementalReferenceNodeUsed(dynField.Field) Then
							If suppSelect.Length = 0 Then
								suppSelect.Append("TT0.*")
							End If

							suppSelect.Append(", ")
							' {0} in the dynamic field expression is replaced by the primary key
							' display field of TT0, so the expression is evaluated per row of the
							' find view.
							suppSelect.AppendFormat(dynField.SqlExpression, _
								"TT0." & Me.Table.FindView.FindDisplayField(Me.Table.PrimaryKeyField).Name)
							suppSelect.Append(" AS ")
							suppSelect.Append(dynField.Field.Name)

							hasSuppSelects = True
						End If
					Next
				Next
			End If

			With context.FromBuilder
				' The derived table is needed only when at least one supplement view is joined or
				' a dynamic field is selected; otherwise the find view is used directly under the
				' node alias, and suppSelect and suppFrom are discarded.
				If joins = 0 And Not hasSuppSelects Then
					.Append(SqlScriptCreator.GetFindViewName(Me.Table.FindView))
				Else
					.Append("(SELECT ")
					.Append(suppSelect.ToString())
					.Append(" FROM ")
					.Append(suppFrom.ToString())
					.Append(")")
				End If
				.Append(" AS ")
				.Append(context.GetTableAlias(Me))
			End With

			' Sort joins are added only when the restriction conditions are not placed in the
			' WHERE clause. The set below makes sure each restriction is joined at most once for
			' this node, even when several sort fields lead to it.
			If context.IgnoreArbitraryRestrictions Then
				' <context.IgnoreArbitraryRestrictions == True> implies that
				' the sorting is simple. We just need to check whether
				' a join is necessary to sort with the "sort reference fields".

				' temporary set of all required arbitray restrictions
				Dim requiredRestrictions As New ObjectSet(Of ArbitraryRestriction)()

				' for each sort field, obtain the appropriate Arbitrary Restriction
				' only if the sort field is a "parent sort fields" (a reference 
				' parent).
				For Each fieldInfo As FieldInfo In Me.FieldInfos
					If fieldInfo.IsUsed AndAlso fieldInfo.SortDirection <> AdHocAnalysis.FieldInfo.SortDirectionType.None Then
						' Sorting by the primary key sorts by the default index, so each reference
						' field in that index may lead to a restricted master table.
						If fieldInfo.Field Is Me.Table.PrimaryKeyField Then
							' primary key -> simple join
							For Each indexField As IndexField In Me.Table.DefaultIndex.Fields
								Dim refField As ReferenceField = TryCast(indexField.Field, ReferenceField)
								If Not refField Is Nothing Then
									CheckArbitraryRestrictionSorting(context, refField.MasterTable, _
									 requiredRestrictions, indexField.Field.IsNullable)
								End If
							Next
						Else
							' reference field -> simple join
							Dim refField As ReferenceField = TryCast(fieldInfo.Field, ReferenceField)
							If Not refField Is Nothing Then
								CheckArbitraryRestrictionSorting(context, refField.MasterTable, _
								 requiredRestrictions, fieldInfo.Field.IsNullable)
							End If
						End If
					End If
				Next
			End If

		End Sub

		Private Sub CheckArbitraryRestrictionSorting(ByVal context As CommandBuilderContext, _
		 ByVal tableToCheck As Table, ByVal restrictionsIncluded As ObjectSet(Of ArbitraryRestriction), _
		 ByVal isSortFieldNullable As Boolean)

			Dim argExpr As ArbitraryRestrictionExpression = Me.Table.ArbitraryRestrictionExpressions(tableToCheck)

			If argExpr Is Nothing Then
				' no arb restriction defined. Check now recursively
				' which arb restriction are required and normally defined
				For Each defIndexField As IndexField In tableToCheck.DefaultIndex.Fields
					Dim defIndexRef As ReferenceField = TryCast(defIndexField.Field, ReferenceField)
					If Not defIndexRef Is Nothing Then
						CheckArbitraryRestrictionSorting(context, defIndexRef.MasterTable, _
						 restrictionsIncluded, isSortFieldNullable OrElse defIndexField.Field.IsNullable)
					End If
				Next
			Else
				' arb restriction defined - check whether it is included
				' already or not.
				If Not restrictionsIncluded.Contains(argExpr.Restriction) Then
					restrictionsIncluded.Include(argExpr.Restriction)

					With context.FromBuilder

						' A nullable sort field must not drop rows whose reference is empty, so
						' LEFT JOIN is used; otherwise INNER JOIN.
						If isSortFieldNullable Then
							.Append(" LEFT JOIN ")
						Else
							.Append(" INNER JOIN ")
						End If

						.Append(SqlScriptCreator.GetFindViewName(tableToCheck.FindView))
						.Append(" AS ")
						' The join alias is the node alias followed by the restriction name, so
						' several restrictions under one node get distinct aliases.
						.Append(context.GetTableAlias(Me))
						.Append(argExpr.Restriction.Name)

						.Append(" ON ")
						.Append(context.GetTableAlias(Me))
						.Append(argExpr.Restriction.Name)
						.Append(".")
						.Append(tableToCheck.FindView.FindViewField(tableToCheck.PrimaryKeyField).Name)
						.Append(" = ")
						.Append(context.GetTableAlias(Me))
						.Append(".")
						.Append(argExpr.FindViewField.Name)
					End With
				End If

			End If
		End Sub


		'------------------------------------------------------------
		' Builds the command text for this and all sub nodes.
		'------------------------------------------------------------
		Public Overridable Sub BuildCommandText( _
						ByVal context As CommandBuilderContext)

			' This node's FROM part must be appended before the child nodes add their joins;
			' restriction conditions precede the field conditions in the WHERE part.
			Me.BuildTableSource(context)

			Me.AddArbitraryRestrictionConditions(context, context.WhereBuilder)
			Me.FieldInfos.BuildCommandText(context, Me.ConditionOperator, Nothing)
			Me.Nodes.BuildCommandText(context)

		End Sub

#End Region

		Public Event UniquePropertyChanged As EventHandler Implements IUniqueProperty(Of Table).UniquePropertyChanged

		Public Sub OnUniquePropertyChanged(ByVal e As EventArgs) _
			Implements IUniqueProperty(Of Table).OnUniquePropertyChanged
			If e Is Nothing Then Throw New ArgumentNullException("e")
			RaiseEvent UniquePropertyChanged(Me, e)
		End Sub

		Public Event UniquePropertyChanging As EventHandler(Of UniquePropertyChangingEventArgs(Of Table)) Implements IUniqueProperty(Of Table).UniquePropertyChanging

		Public Sub OnUniquePropertyChanging(ByVal e As UniquePropertyChangingEventArgs(Of Table)) _
			Implements IUniqueProperty(Of Table).OnUniquePropertyChanging
			If e Is Nothing Then Throw New ArgumentNullException("e")
			RaiseEvent UniquePropertyChanging(Me, e)
		End Sub

#Region "Remove Unused Items"

		Public Sub RemoveUnusedItems()
			Me.Nodes.RemoveUnusedItems()
			Me.FieldInfos.RemoveUnusedItems()
		End Sub

#End Region

#Region "Final Query Generation"

		Public Sub AppendOutputFields(ByVal fields As OutputFieldCollection)
			If fields Is Nothing Then
				Throw New ArgumentNullException("fields")
			End If
			Me.FieldInfos.AppendOutputFields(fields)
			Me.Nodes.AppendOutputFields(fields)
		End Sub

		''' <summary>
		''' Conditions of this node's fields are joined with AND unless this is changed.
		''' </summary>
		Public Property ConditionOperator() As ConditionBuilder.ConnectingOperator = ConditionBuilder.ConnectingOperator.ConnectWithAnd

		Public Function ContainsGroupCalculations() As Boolean
			For Each info As FieldInfo In myFieldInfos
				If info.ContainsGroupCalculations() Then Return True
			Next
			For Each node As TableNodeBase In myNodes
				If node.ContainsGroupCalculations() Then Return True
			Next

			Return False
		End Function

#End Region

		' Updates only the field info list (e.g. does not update the reference tree)
		Friend Sub ResetValidFieldInfos()
			Me.SetValidFieldInfos(False)
			For Each node As TableNodeBase In Me.Nodes
				node.ResetValidFieldInfos()
			Next
		End Sub

		'---------------------------------------------------
		' Returns the Vb.NET >> QueryDefinition <<
		' XML CODE which represents this node and
		' fields and sub nodes.
		'---------------------------------------------------
		Public Overridable Function GetVBCodeQueryDefinition() As String
			Dim result As StringBuilder = New StringBuilder
			result.Append(Me.FieldInfos.GetVBCodeQueryDefinition())
			result.Append(Me.Nodes.GetVBCodeQueryDefinition())
			Return result.ToString
		End Function

		' Adds the @field to the linked FieldInfos.Fields collection.
		Public Function EnsureFieldInfo(ByVal field As Field) As FieldInfo
			' Returns the existing info so a field never gets a second entry.
			If Me.FieldInfos.Contains(field) Then
				Return Me.FieldInfos(field)
			Else
				Return Me.FieldInfos.Add(field)
			End If
		End Function

		' tries to find the field info for the given field NODE RECURSIVE!
		Public Function FindFieldInfo(ByVal field As Field) As FieldInfo
			' This node is searched first, then children depth first; the first match wins.
			Dim info As FieldInfo = Me.FieldInfos(field)
			If info Is Nothing Then
				For Each node As TableNodeBase In Me.Nodes
					info = node.FindFieldInfo(field)
					If Not info Is Nothing Then
						Exit For
					End If
				Next
			End If
			Return info
		End Function

		' populates @runtimeParameterValues with all parameter values
		Friend Sub CollectRuntimeParameters(ByVal runtimeParameterValues As RuntimeParameterValueCollection)
			For Each info As FieldInfo In Me.FieldInfos
				info.CollectRuntimeParameterValues(runtimeParameterValues)
			Next

			For Each refNode As TableNodeBase In Me.Nodes
				refNode.CollectRuntimeParameters(runtimeParameterValues)
			Next
		End Sub

	End Class

End Namespace
