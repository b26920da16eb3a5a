' Builds SQL command text for an ad hoc analysis, modelled as a tree of table nodes, and generates
' VB code that recreates the query definition. A root node holds the starting table. Each
' reference node joins its table to its parent node through a reference field. It does this either
' as an INNER or LEFT JOIN written to the context's FromBuilder, or as a correlated EXISTS or NOT
' EXISTS subquery added to the WhereBuilder. Node collections visit their children in order and
' build command text only for used nodes. The reference-node collection accepts only nodes whose
' reference is listed in its ValidReferences, so that list must be filled before any Add.
Imports System.Collections.ObjectModel
Imports MiraRex.ApplicationCreator.Tasks

Namespace AdHocAnalysis

  ''' <devdoc>
  '''   Represents the item on the root level of the tree that represents the analysis.
  ''' </devdoc>
  Public Class RootTableNode
    Inherits TableNodeBase

    ''' <devdoc>
    '''   Initializes a new instance of the <see cref="RootTableNode"/> class.
    ''' </devdoc>
    Public Sub New()
      MyBase.New()
    End Sub

    ''' <devdoc>
    '''   Initializes a new instance of the <see cref="RootTableNode"/> class.
    ''' </devdoc>
    ''' <param name="query">The query.</param>
    ''' <param name="table">The represented table.</param>
    Public Sub New(ByVal query As QueryDefinition, ByVal table As Table)
      MyBase.New(query, table)
      If query Is Nothing Then Throw New ArgumentNullException("query")
    End Sub

    ''' <devdoc>
    '''   Initializes a new instance of the <see cref="RootTableNode"/> class.
    ''' </devdoc>
    ''' <param name="query">The query.</param>
    ''' <param name="tableName">Name of the represented table.</param>
    Public Sub New(ByVal query As QueryDefinition, ByVal tableName As String)
      ' Resolves the name through DefaultObjects.ApplicationDescription.Database.Tables, the same
      ' lookup used by the QualifiedReferenceName setter and
      ' ReferenceTableNodeBaseCollection.Add(String).
      MyBase.New(query, DefaultObjects.ApplicationDescription.Database.Tables(tableName))
      If query Is Nothing Then Throw New ArgumentNullException("query")
    End Sub


  End Class

  ''' <summary>
  ''' Base for child nodes linked to their parent node by a reference field; the join type decides
  ''' whether the node adds a JOIN to the FROM clause or an EXISTS/NOT EXISTS predicate to the WHERE
  ''' clause, and subclasses supply only the equality join condition.
  ''' </summary>
  Public MustInherit Class ReferenceNodeBase
    Inherits TableNodeBase

    ''' <summary>
    ''' Table on the parent side of the reference, used by QualifiedReferenceName; for a
    ''' supplemental reference, which has no Parent, it is the table owning the supplement field
    ''' view.
    ''' </summary>
    Private Shadows myParentTable As Table
    ''' <summary>
    ''' InnerJoin is the default, which is why GetVBCodeQueryDefinition writes no JoinType line for
    ''' it.
    ''' </summary>
    Private myJoinType As ReferenceNodeJoinType = ReferenceNodeJoinType.InnerJoin
    ''' <summary>
    ''' Written by a constructor, by the Reference setter or by the QualifiedReferenceName setter;
    ''' the Reference setter refuses a second assignment.
    ''' </summary>
    Private myReference As FieldTypes.ReferenceField

    ''' <summary>
    ''' Returns the equality expression linking this node's alias to the parent node's alias; it is
    ''' appended after ON for joins, or after WHERE/AND inside an EXISTS subquery.
    ''' </summary>
    Protected MustOverride Function GetJoinCondition(ByVal context As CommandBuilderContext) As String


    ''' <summary>
    ''' Writes the start of this node's table source. For joins it writes the join keyword, the
    ''' table source and " ON ", and the caller appends the condition. For Exists/NotExists it
    ''' writes only the table source, because the caller runs it on a separate sub-context. The
    ''' given builder decides where arbitrary restriction conditions end up.
    ''' </summary>
    Private Sub BuildCommandTextInternal(ByVal context As CommandBuilderContext, ByVal arbitraryExpressionConditionBuilder As ConditionBuilder)
      Debug.Assert(context IsNot Nothing)

      ' IncludeArbitraryRestrictionExpressions set to False suppresses these conditions for this
      ' node.
      If IncludeArbitraryRestrictionExpressions Then
        AddArbitraryRestrictionConditions(context, arbitraryExpressionConditionBuilder)
      End If
      If JoinType = ReferenceNodeJoinType.Exists OrElse _
          JoinType = ReferenceNodeJoinType.NotExists Then
        BuildTableSource(context)
      Else
        With context.FromBuilder
          Select Case JoinType
            Case ReferenceNodeJoinType.InnerJoin
              .Append(" INNER JOIN ")
            Case ReferenceNodeJoinType.LeftJoin
              .Append(" LEFT JOIN ")
            Case Else
              ' Exists and NotExists were handled in the branch above, so only an unknown value
              ' reaches this case.
              Throw New InvalidOperationException("Unexpected join condition " & JoinType.ToString)
          End Select
          BuildTableSource(context)
          .Append(" ON ")
        End With
      End If
    End Sub

    ''' <summary>
    ''' Adds a JoinType assignment to the base code only when the base produced code and the join is
    ''' not InnerJoin; for example, a LeftJoin node gets the line ".JoinType =
    ''' AdHocAnalysis.ReferenceNodeJoinType.LeftJoin".
    ''' </summary>
    Public Overrides Function GetVBCodeQueryDefinition() As String
      Dim builder As New Text.StringBuilder
      builder.Append(MyBase.GetVBCodeQueryDefinition)
      ' Empty base code means the node contributes nothing, so no JoinType line is added and the
      ' owning collection skips the node entirely.
      If builder.Length > 0 Then
        Select Case JoinType
          Case ReferenceNodeJoinType.InnerJoin ' nothing to do...
          Case Else
            builder.Append(".JoinType = AdHocAnalysis.ReferenceNodeJoinType.")
            builder.Append(JoinType.ToString)
            builder.Append(Environment.NewLine)
        End Select
      End If
      Return builder.ToString
    End Function

    ''' <summary>
    ''' XmlIgnore keeps this runtime switch out of serialized query definitions.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Friend Property IncludeArbitraryRestrictionExpressions() As Boolean = True

    ''' <summary>
    ''' Builds this node's field conditions and then its child nodes, after the join has been
    ''' opened. For LeftJoin, field conditions are collected separately and ANDed into the ON
    ''' clause, so they restrict the joined rows instead of dropping parent rows; other join types
    ''' pass Nothing as the condition builder.
    ''' </summary>
    Protected Sub SupplementFieldsAndNodes(ByVal context As CommandBuilderContext)
      Dim conditionBuilder As ConditionBuilder
      If JoinType = ReferenceNodeJoinType.LeftJoin Then
        conditionBuilder = New ConditionBuilder
      Else
        conditionBuilder = Nothing
      End If

      FieldInfos.BuildCommandText(context, ConditionOperator, conditionBuilder)
      ' This text lands directly after the join condition, which BuildCommandText appends before
      ' calling this method.
      If conditionBuilder IsNot Nothing AndAlso conditionBuilder.HasCondition Then
        With context.FromBuilder
          .Append(" AND (")
          .Append(conditionBuilder.ToString)
          .Append(")"c)
        End With
      End If
      ' Children are built after this node's own ON clause, so their joins follow it in the FROM
      ' text.
      Nodes.BuildCommandText(context)
    End Sub

    ''' <summary>
    ''' Returns True for InnerJoin and LeftJoin so that BuildCommandText writes a regular join. For
    ''' Exists and NotExists it builds the whole subquery here and returns False, so the caller adds
    ''' nothing more.
    ''' </summary>
    Private Function CheckStandardJoinAndHandleExists(ByVal context As CommandBuilderContext) As Boolean
      Debug.Assert(context IsNot Nothing)

      Select Case JoinType
        Case ReferenceNodeJoinType.InnerJoin, ReferenceNodeJoinType.LeftJoin
          Return True
        Case ReferenceNodeJoinType.Exists, ReferenceNodeJoinType.NotExists

          ' A context created from the outer one collects the subquery's FROM and WHERE text
          ' separately from the outer query.
          Dim existsContext As New CommandBuilderContext(context)
          ' Passing the sub-context's WhereBuilder places arbitrary restriction conditions in the
          ' subquery's WHERE clause.
          BuildCommandTextInternal(existsContext, existsContext.WhereBuilder)
          SupplementFieldsAndNodes(existsContext)
          Dim existsExpression As New System.Text.StringBuilder
          If JoinType = ReferenceNodeJoinType.NotExists Then
            existsExpression.Append("NOT ")
          End If
          existsExpression.Append("EXISTS(")
          existsExpression.Append(existsContext.GetCommandText)
          ' The correlation condition is ANDed when the subquery already has a WHERE condition;
          ' otherwise it starts the WHERE clause. For example, NotExists with no conditions yields
          ' "NOT EXISTS(" + subquery text + " WHERE " + join condition + ")".
          If existsContext.WhereBuilder.HasCondition Then
            existsExpression.Append(" AND ")
          Else
            existsExpression.Append(" WHERE ")
          End If
          ' The join condition is resolved against the outer context, not existsContext.
          existsExpression.Append(GetJoinCondition(context))
          existsExpression.Append(")"c)
          ' The finished predicate goes into the outer WHERE clause; the outer FROM clause is left
          ' untouched.
          context.WhereBuilder.AddExpression(existsExpression.ToString)
          Return False
        Case Else
          Throw New InvalidOperationException("Unexpected join type " & JoinType.ToString)
      End Select
    End Function

    ''' <summary>
    ''' The reference must touch table from one side: table is either its Parent (the detail side)
    ''' or its MasterTable. In this constructor the parent-side table is always reference.Parent.
    ''' </summary>
    Protected Sub New(ByVal table As Table, ByVal reference As FieldTypes.ReferenceField, ByVal supportsDynamicFields As Boolean)
      MyBase.New(table, supportsDynamicFields)
      If reference Is Nothing Then Throw New ArgumentNullException("reference")
      If reference.Parent IsNot table AndAlso reference.MasterTable IsNot table Then
        Throw New ArgumentException("reference must be either a field of table or a reference to table.")
      End If
      myReference = reference
      myParentTable = reference.Parent
    End Sub

    ''' <summary>
    ''' Constructor for supplemental reference fields, which have no Parent table. The node's table
    ''' is the reference's MasterTable, and the table owning the supplement field view is passed in
    ''' explicitly as the parent side.
    ''' </summary>
    Protected Sub New(ByVal supplementalReference As FieldTypes.ReferenceField, ByVal tableOfSupplementFieldView As Table, _
         ByVal supportsDynamicFields As Boolean)
      MyBase.New(supplementalReference.MasterTable, supportsDynamicFields)
      If supplementalReference Is Nothing Then Throw New ArgumentNullException("supplementalReference")
      If tableOfSupplementFieldView Is Nothing Then Throw New ArgumentNullException("tableOfSupplementalFieldView")
      If supplementalReference.Parent IsNot Nothing Then Throw New ArgumentException("supplementalReference must be a supplemental field without a parent table.", "supplementalReference")

      myReference = supplementalReference
      myParentTable = tableOfSupplementFieldView
    End Sub

    ''' <summary>
    ''' Leaves the reference and the parent-side table unset; the QualifiedReferenceName setter can
    ''' fill both later.
    ''' </summary>
    Protected Sub New()

    End Sub


    ''' <summary>
    ''' Write-once: assigning Nothing or assigning a second time throws. XmlIgnore applies because
    ''' the reference is carried by QualifiedReferenceName instead.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Shadows Property Reference() As FieldTypes.ReferenceField
      Get
        Return myReference
      End Get
      Set(ByVal value As FieldTypes.ReferenceField)
        If value Is Nothing Then Throw New ArgumentNullException("Reference")
        If myReference IsNot Nothing Then Throw New InvalidOperationException("Reference can only be set once.")
        myReference = value
      End Set
    End Property


    ''' <devdoc>
    '''   Gets or sets qualified name of the reference field.
    ''' </devdoc>
    ''' <value>
    '''   A string value of the form <c>TableName.FieldName</c>.<br/> This 
    '''   must be a valid reference field. 
    ''' </value>
    ''' <remarks>
    '''   It should be possible to initialize this node with a reference to the 
    '''   parent (see <see cref="TableNodeBase.FindReferenceToParent"/>) and 
    '''   vice versa. Therefore reading or writing this property will initialize
    '''   <see cref="ReferenceNodeBase.Reference"/> or respectively set it 
    '''   to <c>Nothing</c> (depending on the <see cref="JoinType"/>.
    ''' </remarks>
    Public Property QualifiedReferenceName As String
      Get
        ' Joins the parent-side table name and the reference name; for example, table Orders with
        ' field Customer gives "Orders.Customer". It throws a NullReferenceException while either
        ' value is unset.
        Return String.Concat(myParentTable.Name, ".", myReference.Name)
      End Get
      Set(ByVal value As String)
        If String.IsNullOrEmpty(value) Then Throw New ArgumentNullException("QualifiedReferenceName")
        ' Exactly one dot is required, so values such as "A" or "A.B.C" are rejected.
        Dim parts As String() = value.Split("."c)
        If parts Is Nothing OrElse parts.Length <> 2 Then Throw New ArgumentException("QualifiedReferenceName must have the form TableName.FieldName.")
        ' The parent-side table is assigned before the reference is resolved and stays assigned
        ' even if no reference is found.
        myParentTable = DefaultObjects.ApplicationDescription.Database.Tables(parts(0))
        Dim referenceName As String = parts(1)
        ' Resolution order is: ordinary fields of the table, then reference fields in its
        ' supplement field views, then reference fields of its dynamic field supplements; the
        ' first name match wins. A non-reference field with that name counts as not found. If
        ' nothing matches, Reference stays unchanged and no error is raised.
        Dim detailReference As FieldTypes.ReferenceField = TryCast(myParentTable.Fields(referenceName), FieldTypes.ReferenceField)
        If detailReference Is Nothing Then
          For Each svw As SupplementFieldView In myParentTable.SupplementFieldViews
            For Each fld As Field In svw.ResultFields
              Dim reference As FieldTypes.ReferenceField = TryCast(fld, FieldTypes.ReferenceField)
              If reference IsNot Nothing AndAlso fld.Name = referenceName Then
                ' The Reference setter throws if a reference is already assigned, so this only
                ' succeeds on a node whose reference is still unset.
                Me.Reference = reference
                Return
              End If
            Next
          Next
        End If
        If detailReference Is Nothing Then
          For Each dfs As DynamicFieldSupplementBase In myParentTable.DynamicFieldSupplements
            For Each df As DynamicField In dfs.GetDynamicFields
              Dim reference As FieldTypes.ReferenceField = TryCast(df.Field, FieldTypes.ReferenceField)
              If reference IsNot Nothing AndAlso reference.Name = referenceName Then
                Me.Reference = reference
                Return
              End If
            Next
          Next
        Else
          Me.Reference = detailReference
        End If
      End Set
    End Property

    ''' <summary>
    ''' For Exists and NotExists, the helper has already done all the work. For joins, this writes
    ''' the join keyword, the table and "ON &lt;join condition&gt;", then places arbitrary
    ''' restriction conditions. Field conditions and child nodes follow through
    ''' SupplementFieldsAndNodes.
    ''' </summary>
    Public Overrides Sub BuildCommandText(ByVal context As CommandBuilderContext)
      If CheckStandardJoinAndHandleExists(context) Then
        Dim conditionBuilder As New ConditionBuilder
        BuildCommandTextInternal(context, conditionBuilder)
        context.FromBuilder.Append(GetJoinCondition(context))
        If conditionBuilder.HasCondition Then
          ' Restrictions on a LeftJoin go into the ON clause, because putting them in WHERE would
          ' drop parent rows that have no match.
          If JoinType = ReferenceNodeJoinType.InnerJoin Then
            context.WhereBuilder.AddExpression(conditionBuilder.ToString)
          Else
            context.FromBuilder.Append(" AND ")
            context.FromBuilder.Append(conditionBuilder.ToString)
          End If
        End If

        SupplementFieldsAndNodes(context)
      End If
    End Sub


    ''' <summary>
    ''' Recursively turns off display for every field of the node and its descendants, because an
    ''' Exists/NotExists subquery returns no columns to the outer query. Any aggregate condition
    ''' found along the way makes it throw.
    ''' </summary>
    Private Sub ResetFieldDisplay(ByVal node As TableNodeBase)
      ' reset the FieldDisplay and reject aggregate functions
      For Each fieldInfo As FieldInfo In node.FieldInfos
        fieldInfo.DisplayValue = False
        If fieldInfo.Conditions.Where(Function(condition) condition.IsAggregateCondition).FirstOrDefault IsNot Nothing Then
          Throw New InvalidOperationException("Aggregatfunktionen werden bei Existenz/nicht-Existenz nicht unterstützt.")
        End If
      Next
      For Each child As TableNodeBase In node.Nodes
        ResetFieldDisplay(child)
      Next
    End Sub
    ''' <summary>
    ''' Gets or sets the type of join.
    ''' </summary>
    ''' <value>
    '''   The type of operator connecting this table with its parent table in the 
    '''   Where clause. 
    ''' </value>
    ''' <remarks>
    '''   The <see cref="ReferenceNodeJoinType.LeftJoin"/> and 
    '''   <see cref="ReferenceNodeJoinType.NotExists"/> is allowed to be defined
    '''   recursively.
    ''' </remarks>
    Public Property JoinType() As ReferenceNodeJoinType
      Get
        Return myJoinType
      End Get
      Set(ByVal value As ReferenceNodeJoinType)
        ' The value is stored before the reset, so JoinType stays Exists/NotExists even when
        ' ResetFieldDisplay throws on an aggregate condition.
        myJoinType = value
        ' Switching back to a join type does not restore the display flags that were cleared.
        If myJoinType = ReferenceNodeJoinType.Exists Or myJoinType = ReferenceNodeJoinType.NotExists Then
          ResetFieldDisplay(Me)
        End If
      End Set
    End Property

    ''' <summary>
    '''   Determines if this node is a relation inside an Exists relation.
    ''' </summary>
    ''' <returns>
    '''   <c>True</c> if at least one of the direct ascendants has the join type 
    '''   <see cref="ReferenceNodeJoinType.Exists"/> or <see cref="ReferenceNodeJoinType.NotExists"/>.
    ''' </returns>
    Public Function IsPartOfExistsExpression() As Boolean
      ' Walks up the Parent chain until it finds a node with Exists/NotExists, or reaches a parent
      ' that is not a ReferenceNodeBase, such as the root.
      If JoinType = ReferenceNodeJoinType.Exists OrElse _
        JoinType = ReferenceNodeJoinType.NotExists Then
        Return True
      Else
        Dim parentReference As ReferenceNodeBase = TryCast(Parent, ReferenceNodeBase)
        If parentReference Is Nothing Then
          Return False
        Else
          Return parentReference.IsPartOfExistsExpression
        End If
      End If
    End Function

    ''' <summary>
    ''' Exists and NotExists nodes count as used even without displayed fields, because they still
    ''' constrain the outer query; this keeps them through RemoveUnusedItems and in
    ''' BuildCommandText.
    ''' </summary>
    Public Overrides ReadOnly Property IsUsed() As Boolean
      Get
        Return JoinType = ReferenceNodeJoinType.Exists OrElse _
            JoinType = ReferenceNodeJoinType.NotExists OrElse _
            MyBase.IsUsed
      End Get
    End Property

  End Class


  ''' <devdoc>
  '''   Represents a node that represents a table for which the selected table is 
  '''   the master table.
  ''' </devdoc>
  Public Class DetailReferenceNode
    Inherits ReferenceNodeBase

    ''' <devdoc>
    '''   Initializes a new instance of the <see cref="DetailReferenceNode"/> class.
    ''' </devdoc>
    ''' <param name="reference">The reference.</param>
    ''' <param name="supportsDynamicFields">
    '''   A boolean value that specifies if the new node will support dynamic 
    '''   fields. Set to <c>False</c> if not referenced directly by the query node.
    ''' </param>
    Public Sub New(ByVal reference As FieldTypes.ReferenceField, ByVal supportsDynamicFields As Boolean)
      ' The node's table is the reference's Parent, which is the table holding the reference
      ' field.
      MyBase.New(reference.Parent, reference, supportsDynamicFields)
    End Sub

    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' This node holds the reference field and the parent node supplies its primary key, producing
    ''' thisAlias.referenceColumn = parentAlias.primaryKeyColumn. Column names are taken from each
    ''' table's view rather than from the raw fields.
    ''' </summary>
    Protected Overrides Function GetJoinCondition(ByVal context As CommandBuilderContext) As String
      Dim builder As New System.Text.StringBuilder
      With builder
        .Append(context.GetTableAlias(Me))
        .Append("."c)
        .Append(Me.Reference.Parent.FindView.FindViewField(Me.Reference).Name)
        .Append(" = ")
        .Append(context.GetTableAlias(Parent))
        .Append("."c)
        .Append(Parent.Table.FindView.FindViewField(Parent.Table.PrimaryKeyField).Name)
      End With
      Return builder.ToString
    End Function


  End Class

  ''' <devdoc>
  '''   Represents a node that represents a table for which the selected table is 
  '''   a detail table (the table ist the Parent of the reference).
  ''' </devdoc>
  Public Class ParentReferenceNode
    Inherits ReferenceNodeBase


    Public Sub New()
      MyBase.New()
    End Sub

    ''' <devdoc>
    '''   Initializes a new instance of the <see cref="ParentReferenceNode"/> 
    '''   class using a normal reference.
    ''' </devdoc>
    ''' <param name="reference">A reference.</param>
    ''' <param name="supportsDynamicFields">
    '''   A boolean value that specifies if the new node will support dynamic 
    '''   fields. Set to <c>False</c> if not referenced directly by the query node.
    ''' </param>
    Public Sub New( _
        ByVal reference As FieldTypes.ReferenceField, _
        ByVal supportsDynamicFields As Boolean)
      ' The node's table is the reference's MasterTable, and the parent node's table holds the
      ' reference field.
      MyBase.New(reference.MasterTable, reference, supportsDynamicFields)
    End Sub

    ''' <summary>
    ''' Variant for supplemental references; the table owning the supplement field view becomes the
    ''' parent-side table.
    ''' </summary>
    Public Sub New( _
          ByVal supplementalReference As FieldTypes.ReferenceField, ByVal tableOfSupplementFieldView As Table, _
          ByVal supportsDynamicFields As Boolean)
      MyBase.New(supplementalReference, tableOfSupplementFieldView, supportsDynamicFields)
    End Sub


    ''' <summary>
    ''' Mirror image of DetailReferenceNode: this node supplies its primary key and the parent side
    ''' supplies the reference column. A supplemental reference has no Parent table, so its own name
    ''' is used as the column instead of a view field name.
    ''' </summary>
    Protected Overrides Function GetJoinCondition(ByVal context As CommandBuilderContext) As String
      Dim builder As New System.Text.StringBuilder
      With builder
        .Append(context.GetTableAlias(Me))
        .Append("."c)
        .Append(Me.Table.FindView.FindViewField(Me.Table.PrimaryKeyField).Name)
        .Append(" = ")
        .Append(context.GetTableAlias(Parent))
        .Append("."c)
        If Me.Reference.Parent Is Nothing Then
          .Append(Me.Reference.Name)
        Else
          .Append(Parent.Table.FindView.FindViewField(Me.Reference).Name)
        End If
      End With
      Return builder.ToString
    End Function

  End Class


  ''' <summary>
  ''' XmlInclude lets XmlSerializer handle the derived ReferenceTableNodeBaseCollection wherever
  ''' this base type is declared.
  ''' </summary>
  <System.Xml.Serialization.XmlInclude(GetType(ReferenceTableNodeBaseCollection))> _
  Public Class TableNodeBaseCollection
    Inherits MiraRex.Utilities.Collections.ParentedUniqueReferenceItemsCollection(Of TableNodeBase, TableNodeBase)


    Public Sub New(ByVal parent As TableNodeBase)
      MyBase.New(parent)
    End Sub


    ''' <summary>
    ''' Returns the first child whose table is this exact instance, or Nothing if there is none.
    ''' </summary>
    <CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1043:UseIntegralOrStringArgumentForIndexers")> _
    Default Public Overloads ReadOnly Property Item(ByVal table As Table) As TableNodeBase
      Get
        For Each child As TableNodeBase In Me
          If child.Table Is table Then Return child
        Next
        Return Nothing
      End Get
    End Property

    ''' <summary>
    ''' Children are built in collection order, which becomes the order of their joins; nodes whose
    ''' IsUsed is False contribute nothing.
    ''' </summary>
    Public Sub BuildCommandText(ByVal context As CommandBuilderContext)
      For Each node As TableNodeBase In Me
        If node.IsUsed Then
          node.BuildCommandText(context)
        End If
      Next
    End Sub


    ''' <summary>
    ''' Returns the first child whose table name equals tableName, or Nothing.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal tableName As String) As TableNodeBase
      Get
        For Each child As TableNodeBase In Me
          If child.Table.Name = tableName Then Return child
        Next
        Return Nothing
      End Get
    End Property

    ''' <summary>
    ''' Prunes depth-first: each child prunes its own subtree first and is then removed if it is no
    ''' longer used. The index advances only when an item stays, because RemoveAt shifts the next
    ''' item into the current slot.
    ''' </summary>
    Public Sub RemoveUnusedItems()
      Dim index As Integer = 0
      While index < Me.Count
        Me(index).RemoveUnusedItems()
        If Me(index).IsUsed Then
          index += 1
        Else
          Me.RemoveAt(index)
        End If
      End While
    End Sub

    ''' <summary>
    ''' Each child appends its output fields in collection order; the null check applies even when
    ''' the collection is empty.
    ''' </summary>
    Public Sub AppendOutputFields(ByVal fields As OutputFieldCollection)
      If fields Is Nothing Then Throw New ArgumentNullException("fields")
      For Each node As TableNodeBase In Me
        node.AppendOutputFields(fields)
      Next
    End Sub

  End Class


  Partial Public Class ValidReference
    Private myTable As Table
    Private myIsDetailReference As Boolean
    Private myReference As FieldTypes.ReferenceField

    ''' <summary>
    ''' The table must be one end of the reference. isDetailReference is stored as given without
    ''' being checked against that end; ReferenceTableNodeBaseCollection.Add(ValidReference) uses it
    ''' to choose the node type.
    ''' </summary>
    Public Sub New(ByVal table As Table, ByVal reference As FieldTypes.ReferenceField, ByVal isDetailReference As Boolean)
      If table Is Nothing Then Throw New ArgumentNullException("table")
      If reference Is Nothing Then Throw New ArgumentNullException("reference")
      If table IsNot reference.Parent AndAlso table IsNot reference.MasterTable Then
        Throw New ArgumentException("table must be either the Parent or the MasterTable of reference.")
      End If
      myTable = table
      myReference = reference
      myIsDetailReference = isDetailReference
    End Sub

    Public ReadOnly Property Table() As Table
      Get
        Return myTable
      End Get
    End Property

    Public ReadOnly Property Reference() As FieldTypes.ReferenceField
      Get
        Return myReference
      End Get
    End Property

    Public ReadOnly Property IsDetailReference() As Boolean
      Get
        Return myIsDetailReference
      End Get
    End Property

  End Class

  ''' <summary>
  ''' Thrown by ValidReferenceCollection.GetUniqueItem when a lookup that must be unambiguous finds
  ''' more than one entry.
  ''' </summary>
  <Serializable()> _
  Public Class ReferenceNotUniqueException
    Inherits Exception

    Public Sub New(ByVal message As String)
      MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal inner As Exception)
      MyBase.New(message, inner)
    End Sub

  End Class

  Public Class ValidReferenceCollection
    Inherits MiraRex.Utilities.Collections.UniqueReferenceItemsCollection(Of ValidReference)

    Public Sub New()
      MyBase.New()

    End Sub

    ''' <summary>
    ''' Matches on reference name only, ignoring table and direction; returns the first match, or
    ''' Nothing.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal referenceFieldName As String) As ValidReference
      Get
        For Each candidate As ValidReference In Me
          If candidate.Reference.Name = referenceFieldName Then Return candidate
        Next
        Return Nothing
      End Get
    End Property

    ''' <summary>
    ''' Returns the single entry whose reference is this exact instance, or Nothing if there is
    ''' none. A second match throws, for example when the same reference is listed once with
    ''' IsDetailReference True and once with False.
    ''' </summary>
    Public Overloads Function GetUniqueItem(ByVal referenceField As FieldTypes.ReferenceField) As ValidReference
      Dim result As ValidReference = Nothing
      For Each item As ValidReference In Me
        If item.Reference Is referenceField Then
          If result Is Nothing Then
            result = item
          Else
            Throw New ReferenceNotUniqueException( _
                  String.Format("The ReferenceField {0} occurs more than once in the ValidReferences", referenceField))
          End If
        End If
      Next
      Return result
    End Function


    ''' <summary>
    ''' Also filters by direction, so the same reference may appear once per direction without an
    ''' error.
    ''' </summary>
    Public Overloads Function GetUniqueItem(ByVal referenceField As FieldTypes.ReferenceField, ByVal toDetail As Boolean) As ValidReference
      Dim result As ValidReference = Nothing
      For Each item As ValidReference In Me
        If item.Reference Is referenceField Then
          If item.IsDetailReference = toDetail Then
            If result Is Nothing Then
              result = item
            Else
              Throw New ReferenceNotUniqueException( _
                    String.Format("The ReferenceField {0} occurs more than once in the ValidReferences", referenceField))
            End If
          End If
        End If
      Next
      Return result
    End Function

    ''' <summary>
    ''' Unlike GetUniqueItem, a second match returns False instead of throwing, so True means
    ''' exactly one entry matched.
    ''' </summary>
    Public Overloads Function Contains(ByVal referenceField As FieldTypes.ReferenceField, ByVal toDetail As Boolean) As Boolean
      Dim result As ValidReference = Nothing
      For Each item As ValidReference In Me
        If item.Reference Is referenceField Then
          If item.IsDetailReference = toDetail Then
            If result Is Nothing Then
              result = item
            Else
              Return False
            End If
          End If
        End If
      Next
      Return result IsNot Nothing
    End Function

    ''' <summary>
    ''' Counts entries for this table instance; Add(Table) requires the count to be exactly one.
    ''' </summary>
    Public ReadOnly Property TableOccurrenceCount(ByVal table As Table) As Integer
      Get
        Dim result As Integer
        For Each item As ValidReference In Me
          If item.Table Is table Then result += 1
        Next
        Return result
      End Get
    End Property

    ''' <summary>
    ''' Throws, rather than returning the first match, when the table appears more than once.
    ''' </summary>
    <CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1043:UseIntegralOrStringArgumentForIndexers")> _
    Default Public Overloads ReadOnly Property Item(ByVal table As Table) As ValidReference
      Get
        Dim result As ValidReference = Nothing
        For Each candidate As ValidReference In Me
          If candidate.Table Is table Then
            If result Is Nothing Then
              result = candidate
            Else
              Throw New InvalidOperationException("This table is not unique in this collection.")
            End If
          End If
        Next
        Return result
      End Get
    End Property
  End Class


  ''' <summary>
  ''' Children reached through references; every node added must use a reference listed in
  ''' ValidReferences.
  ''' </summary>
  Public Class ReferenceTableNodeBaseCollection
    Inherits TableNodeBaseCollection

    ''' <summary>
    ''' Starts empty; Validate and every Add overload reject nodes until this lists the relevant
    ''' references.
    ''' </summary>
    Private myValidReferences As New ValidReferenceCollection

    Public Sub New(ByVal parent As TableNodeBase)
      MyBase.New(parent)
    End Sub

    <System.Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property ValidReferences() As ValidReferenceCollection
      Get
        Return myValidReferences
      End Get
    End Property

    ''' <summary>
    ''' After the base checks pass, a node that is not a ReferenceNodeBase, or whose Reference
    ''' instance is not in ValidReferences, throws rather than returning False.
    ''' </summary>
    Protected Overrides Function Validate(ByVal targetIndex As Integer, ByVal item As TableNodeBase) As Boolean
      If MyBase.Validate(targetIndex, item) Then
        Dim reference As ReferenceNodeBase = TryCast(item, ReferenceNodeBase)
        If reference Is Nothing Then Throw New ArgumentException("Items must be of type ReferenceNodeBase")
        If myValidReferences.Where(Function(vr) vr.Reference Is reference.Reference).FirstOrDefault Is Nothing Then
          Throw New ArgumentException("This item has the wrong ReferenceField.")
        Else
          Return True
        End If
      Else
        Return False
      End If
    End Function

    ''' <summary>
    ''' Chooses the node type from which end of its unique valid reference the table is: the Parent
    ''' end gives a DetailReferenceNode, and the MasterTable end gives a ParentReferenceNode. A
    ''' self-reference becomes a detail node because Parent is tested first. Zero or several valid
    ''' references for the table throw.
    ''' </summary>
    Public Overloads Function Add(ByVal table As Table) As ReferenceNodeBase
      If table Is Nothing Then Throw New ArgumentNullException("table")

      Select Case myValidReferences.TableOccurrenceCount(table)
        Case 0
          Throw New ArgumentException("This table is not valid for this collection.")
        Case 1
          Dim reference As FieldTypes.ReferenceField = myValidReferences(table).Reference
          Dim node As ReferenceNodeBase
          If reference.Parent Is table Then
            node = New DetailReferenceNode(reference, Me.Parent.SupportsDynamicFields)
          ElseIf reference.MasterTable Is table Then
            node = New ParentReferenceNode(reference, Me.Parent.SupportsDynamicFields)
          Else
            Throw New ArgumentException("The reference does not match the table.")
          End If
          MyBase.Add(node)
          Return node
        Case Else
          Throw New ArgumentException("This table is not unique in this collection.")
      End Select
    End Function


    ''' <summary>
    ''' Accepts only a ValidReference contained in ValidReferences. Passing Nothing, which happens
    ''' when a GetUniqueItem lookup in another overload finds no match, throws
    ''' ArgumentNullException.
    ''' </summary>
    Public Overloads Function Add(ByVal reference As ValidReference) As ReferenceNodeBase
      If reference Is Nothing Then Throw New ArgumentNullException("reference")
      If Me.ValidReferences.Contains(reference) Then
        Dim node As ReferenceNodeBase
        If reference.IsDetailReference Then
          node = New DetailReferenceNode(reference.Reference, Me.Parent.SupportsDynamicFields)
        ElseIf reference.Reference.MasterTable Is reference.Table Then
          ' A supplemental reference has no Parent, so the parent node's table is passed as the
          ' table of its supplement field view.
          If reference.Reference.Parent Is Nothing Then
            node = New ParentReferenceNode(reference.Reference, Me.Parent.Table, Me.Parent.SupportsDynamicFields)
          Else
            node = New ParentReferenceNode(reference.Reference, Me.Parent.SupportsDynamicFields)
          End If
        Else
          Throw New ArgumentException("Invalide reference.")
        End If
        MyBase.Add(node)
        Return node
      Else
        Throw New ArgumentException("Invalid reference.", "reference")
      End If
    End Function

    ''' <summary>
    ''' Resolves the table by name and delegates to Add(Table), so the name must map to exactly one
    ''' valid reference.
    ''' </summary>
    Public Overloads Function Add(ByVal tableName As String) As ReferenceNodeBase
      Return Add(MiraRex.ApplicationCreator.DefaultObjects. _
                  ApplicationDescription. _
                  Database. _
                  Tables(tableName))
    End Function

    Public Overloads Function Add(ByVal referenceField As FieldTypes.ReferenceField) As ReferenceNodeBase
      ' GetUniqueItem throws ReferenceNotUniqueException when the field is listed in both
      ' directions; use the overload that takes toDetail in that case.
      Return Add(ValidReferences.GetUniqueItem(referenceField))
    End Function

    Public Overloads Function Add(ByVal referenceField As FieldTypes.ReferenceField, ByVal toDetail As Boolean) As ReferenceNodeBase
      Return Add(ValidReferences.GetUniqueItem(referenceField, toDetail))
    End Function


    ''' <summary>
    ''' Looks up the valid reference by name only, through the string indexer; an unknown name ends
    ''' in ArgumentNullException from Add(ValidReference).
    ''' </summary>
    Function AddBySupplementalReferenceFieldName(ByVal supplementalReferenceFieldName As String) As ReferenceNodeBase
      Return Me.Add(Me.ValidReferences(supplementalReferenceFieldName))
    End Function


    ''' <summary>
    ''' Takes the first reference field with this name among the parent table's supplement field
    ''' views and returns the child that uses that exact field; it returns Nothing if that field has
    ''' no node.
    ''' </summary>
    Public ReadOnly Property ItemBySupplementalReferenceFieldName(ByVal supplementalReferenceFieldName As String) As ReferenceNodeBase
      Get
        For Each svw As SupplementFieldView In Me.Parent.Table.SupplementFieldViews
          For Each fld As Field In svw.ResultFields
            Dim supplementalReference As FieldTypes.ReferenceField = TryCast(fld, FieldTypes.ReferenceField)
            If supplementalReference Is Nothing OrElse supplementalReference.Name <> supplementalReferenceFieldName Then Continue For
            Return Item(supplementalReference)
          Next
        Next
        Return Nothing
      End Get
    End Property

    Public Function Contains(ByVal reference As FieldTypes.ReferenceField) As Boolean
      Return Item(reference) IsNot Nothing
    End Function

    ''' <summary>
    ''' Iterating as ReferenceNodeBase relies on Validate having rejected every other node type.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal reference As FieldTypes.ReferenceField) As ReferenceNodeBase
      Get
        For Each node As ReferenceNodeBase In Me
          If node.Reference Is reference Then Return node
        Next
        Return Nothing
      End Get
    End Property

    ''' <summary>
    ''' Table, reference and direction must all match; direction is compared by whether the node is
    ''' a DetailReferenceNode.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal validReference As ValidReference) As ReferenceNodeBase
      Get
        For Each node As ReferenceNodeBase In Me
          If node.Table Is validReference.Table AndAlso _
              node.Reference Is validReference.Reference AndAlso _
              validReference.IsDetailReference = TypeOf node Is DetailReferenceNode Then
            Return node
          End If
        Next
        Return Nothing
      End Get
    End Property

    ''' <summary>
    ''' Wraps each child's code in a With .Add("TableName") ... End With block inside a With .Nodes
    ''' block. Children with empty code are skipped, and when every child is empty the result is an
    ''' empty string rather than a bare With/End With pair.
    ''' </summary>
    Public Function GetVBCodeQueryDefinition() As String
      Dim builder As New System.Text.StringBuilder
      Dim hasContents As Boolean
      If Me.Items IsNot Nothing AndAlso Me.Items.Count > 0 Then
        builder.Append("With .Nodes" & Environment.NewLine)
        For Each tnb As TableNodeBase In Me.Items
          Dim nodeCode As String = tnb.GetVBCodeQueryDefinition
          If nodeCode.Length > 0 Then
            builder.Append("With .Add(""" & tnb.TableName & """)" & Environment.NewLine)
            builder.Append(nodeCode)
            builder.Append("End With" & Environment.NewLine)
            hasContents = True
          End If
        Next
        builder.Append("End With" & Environment.NewLine)
      End If
      If hasContents Then
        Return builder.ToString
      Else
        Return String.Empty
      End If

    End Function
  End Class




End Namespace
