' Collects the parts of one SQL SELECT statement (select expressions, FROM text, WHERE and HAVING
' conditions, GROUP BY names and ORDER BY fields) and joins them into command text in
' GetCommandText. While callers fill these parts, the context hands out table aliases (T0, T1, …)
' and parameter names (P0, P1, …). On the first request for a name it adds a matching
' IDataParameter to the shared IDbCommand. A subcontext built from a parent keeps the parent's
' command, runtime values and parameter counter. Its alias numbers continue after the parent's
' alias count at the moment it was created.
Imports MiraRex.Utilities.Collections
Imports System.Data
Imports System.Globalization
Imports System.Text

Namespace AdHocAnalysis

  Public Class CommandBuilderContext

#Region "Constructor for subcontexts"

    ''' <summary>Creates a subcontext which uses the same IDbCommand and the same RuntimeParameterValueCollection but share only table aliases instance and parameter IDs.
    ''' Property SuppressDuplicates is always False (tricky for UNION commands)
    ''' Property IgnoreArbitraryRestrictions taken from parent context.
    ''' Property UseAllFields is always True
    ''' <para>A common use case is the need for an SQL command which uses a <c>UNION</c> clause. This consists of at least two <c>SELECT</c> statements. Both
    ''' statements should use the same table aliases.</para></summary>
    ''' <param name="parentContext">Instance on which the new instance is based.</param>
    Public Sub New(ByVal parentContext As CommandBuilderContext)
      ' The subcontext always selects all rows with number 0, which is the only combination the
      ' main constructor's range check allows besides a positive count.
      MyBase.New
      If parentContext Is Nothing Then
        Throw New ArgumentNullException("parentContext")
      End If
      Me._RuntimeParameterValues = parentContext.RuntimeParameterValues
      Me._Command = parentContext.Command
      Me._SuppressDuplicates = False
      Me._ContainsGroupCalculations = False
      Me._IgnoreArbitraryRestrictions = parentContext.IgnoreArbitraryRestrictions
      Me.myTopClause = TopClauseStyle.AllRows
      Me.myTopClauseNumber = 0
      Me._UseAllFields = True
      ' Alias numbering continues from the parent. For example, a parent holding T0 and T1 with
      ' offset 0 gives offset 2, so the subcontext's first new table becomes T2.
      Me.myTableAliasOffset = parentContext.TableAliasCount
      ' The parent's counter context is either the parent itself or the root it already points to,
      ' so every context derived from one root draws parameter numbers from that root.
      Me._ParameterCountContext = parentContext.ParameterCountContext
      Me._CustomPrecedingOrderByExpression = String.Empty
      Me._Style = parentContext.Style
    End Sub

#End Region

#Region "Construction"

    Public Sub New(ByVal runtimeParameterValues As RuntimeParameterValueCollection, ByVal command As IDbCommand, _
                   ByVal suppressDuplicates As Boolean, ByVal containsGroupCalculations As Boolean, _
                   ByVal ignoreArbitraryRestrictions As Boolean, ByVal topClause As TopClauseStyle, _
                   ByVal topClauseNumber As Integer, ByVal useAllFields As Boolean, _
                   ByVal customPrecedingOrderByExpression As String, ByVal style As SqlStatementStyles)
      MyBase.New()
      If runtimeParameterValues Is Nothing Then
        Throw New ArgumentNullException("runtimeParameters")
      End If
      If command Is Nothing Then
        Throw New ArgumentNullException("command")
      End If
      ' Negative numbers are always rejected. AllRows accepts 0. TopNRows and TopNPercent need at
      ' least 1, and percent is capped at 99. So (TopNPercent, 100) and (TopNRows, 0) throw, while
      ' (AllRows, 0) and (TopNRows, 500) pass.
      If topClauseNumber < 0 OrElse ((topClause <> TopClauseStyle.AllRows) AndAlso (topClauseNumber < 1)) OrElse (topClause = TopClauseStyle.TopNPercent AndAlso topClauseNumber > 99) Then
        Throw New ArgumentOutOfRangeException("topClauseNumber")
      End If
      Me._RuntimeParameterValues = runtimeParameterValues
      Me._Command = command
      Me._SuppressDuplicates = suppressDuplicates
      Me._ContainsGroupCalculations = containsGroupCalculations
      Me._IgnoreArbitraryRestrictions = ignoreArbitraryRestrictions
      Me.myTopClause = topClause
      Me.myTopClauseNumber = topClauseNumber
      Me._UseAllFields = useAllFields
      Me._Style = style
      ' A context built this way owns its parameter counter, and subcontexts delegate to it.
      Me._ParameterCountContext = Me
      ' Nothing is stored as an empty string so that GetCommandText can test Length without a null
      ' check.
      If customPrecedingOrderByExpression Is Nothing Then
        Me._CustomPrecedingOrderByExpression = String.Empty
      Else
        Me._CustomPrecedingOrderByExpression = customPrecedingOrderByExpression
      End If
    End Sub

#End Region

#Region "Alias names"

    Public Const UnicodeHumanReadableAliasNameSuffix As String = "₂"
    Public Const AsciiHumanReadableAliasNameSuffix As String = "2"

    ''' <summary>
    ''' Alias per table node for this context only; an alias is created on first request in
    ''' GetTableAlias.
    ''' </summary>
    Private myTableAlias As New Dictionary(Of TableNodeBase, String)
    Private myTableAliasOffset As Integer
    Private ReadOnly Property ParameterCountContext As CommandBuilderContext

    Private myInputFieldParameterNames As New Dictionary(Of InputField, String)
    Private myArbitraryRestrictionParameterNames As New Dictionary(Of ArbitraryRestriction, String)
    ''' <summary>
    ''' Starts at -1 so that the first increment yields 0, making the first parameter name P0.
    ''' </summary>
    Private myOwnParameterNumber As Integer = -1
    Private myTopClause As TopClauseStyle
    Private myTopClauseNumber As Integer

    ''' <summary>
    ''' Only the owning context increments. Other contexts forward the call, so parameter names stay
    ''' unique across all contexts that share one command.
    ''' </summary>
    Private Function IncreaseAndGetParameterNumber() As Integer
      If Me.ParameterCountContext Is Me Then
        Me.myOwnParameterNumber += 1
        Return Me.myOwnParameterNumber
      Else
        Return Me.ParameterCountContext.IncreaseAndGetParameterNumber
      End If
    End Function

    ''' <summary>
    ''' Sum of this context's own aliases and the offset taken from the parent. It is used both for
    ''' numbering new aliases and as the offset for further subcontexts.
    ''' </summary>
    Private ReadOnly Property TableAliasCount As Integer
      Get
        Return Me.myTableAlias.Count + Me.myTableAliasOffset
      End Get
    End Property

#End Region

#Region "Command"

    Public ReadOnly Property Command As IDbCommand

    Public ReadOnly Property QualifiedSelectFieldExpressions As New QualifiedSelectFieldExpressionCollection(False)

    Public ReadOnly Property QualifiedGroupByFieldNames As New UniqueReferenceItemsCollection(Of String)

    ''' <summary>The primary order is given by the selectable fields in order of their creation, the secondary order is given by the group by fields in order of selection</summary>
    Public ReadOnly Property OrderByExpressions As New OrderByFieldCollection(False)

#Region "FromBuilder"

    Public ReadOnly Property FromBuilder As New StringBuilder

#End Region

#Region "WhereBuilder"

    Public ReadOnly Property WhereBuilder As New ConditionBuilder

#End Region

#Region "HavingBuilder"

    Public ReadOnly Property HavingBuilder As New ConditionBuilder

#End Region

    Public Function GetCommandText() As String
      Dim myBuilder As New StringBuilder
#Region "SELECT ..."
      myBuilder.Append("SELECT ")
      ' With UseAllFields the select list is just "*". DISTINCT, TOP and the collected select
      ' expressions are not emitted in that case.
      If Me.UseAllFields Then
        myBuilder.Append("*")
      Else
        If Me.SuppressDuplicates Then
          myBuilder.Append("DISTINCT ")
        End If
        If Me.myTopClause <> TopClauseStyle.AllRows Then
          myBuilder.Append("TOP ")
          myBuilder.Append(Me.myTopClauseNumber.ToString(CultureInfo.InvariantCulture))
          myBuilder.Append(" ")
          If Me.myTopClause = TopClauseStyle.TopNPercent Then
            myBuilder.Append("PERCENT ")
          End If
        End If

        Dim firstField As Boolean = True
        ' Each expression's collection position becomes its secondary key, so expressions with
        ' equal PrimaryDisplayOrder come out in the order they were added. Primaries 1, 0, 1 at
        ' positions 0, 1, 2 emit positions 1, 0, 2.
        For index As Integer = 0 To Me.QualifiedSelectFieldExpressions.Count - 1
          Me.QualifiedSelectFieldExpressions(index).SecondaryDisplayOrder = index
        Next
        For Each myExpression As QualifiedSelectFieldExpression In Me.QualifiedSelectFieldExpressions.OrderBy(Function(e) e.PrimaryDisplayOrder).ThenBy(Function(e) e.SecondaryDisplayOrder)
          If firstField Then
            firstField = False
          Else
            myBuilder.Append(", ")
          End If
          myBuilder.Append(myExpression.QualifiedExpression)
          ' Only expressions with a non-empty alias get an "AS [alias]" suffix.
          If myExpression.AliasName.Length > 0 Then
            myBuilder.Append(" AS [")
            myBuilder.Append(myExpression.AliasName)
            myBuilder.Append("]")
          End If
        Next
        ' With DISTINCT, SQL Server requires ORDER BY items to appear in the select list. Sort
        ' fields not already selected are therefore appended, unaliased, after the regular fields.
        If Me.SuppressDuplicates Then
          ' append all fields used for sorting which are not part of the selected fields 
          For Each myOrderField As OrderByField In Me.OrderByExpressions
            If Not Me.QualifiedSelectFieldExpressions.ContainsExpression(myOrderField.QualifiedFieldName) Then
              If firstField Then
                firstField = False
              Else
                myBuilder.Append(", ")
              End If
              myBuilder.Append(myOrderField.QualifiedFieldName)
            End If
          Next
        End If
      End If
#End Region
#Region "FROM ..."
      myBuilder.Append(" FROM ")
      myBuilder.Append(Me.FromBuilder.ToString)
#End Region
#Region "WHERE ..."
      If Me.WhereBuilder.HasCondition Then
        myBuilder.Append(" WHERE ")
        ' With UseAllFields the whole condition is wrapped in parentheses as one group.
        If Me.UseAllFields Then
          ' this is the case if we are using a select into. In this case we must ensure that all referenced fields will be created, even if they are part of a NULL-possible relation
          myBuilder.Append("(")
        End If
        myBuilder.Append(Me.WhereBuilder.ToString)
        If Me.UseAllFields Then
          ' this is the case if we are using a select into. In this case we must ensure that all referenced fields will be created, even if they are part of a NULL-possible relation
          myBuilder.Append(")")
        End If
      End If
#End Region
#Region "GROUP BY ..."
      ' Each collected name is emitted once, in the collection's enumeration order, separated by
      ' commas.
      If Me.QualifiedGroupByFieldNames.Count > 0 Then
        myBuilder.Append(" GROUP BY ")
        Dim firstField As Boolean = True
        For Each myExpression As String In Me.QualifiedGroupByFieldNames

          If firstField Then
            firstField = False
          Else
            myBuilder.Append(", ")
          End If
          myBuilder.Append(myExpression)
        Next
      End If
#End Region
#Region "HAVING..."
      If Me.HavingBuilder.HasCondition Then
        myBuilder.Append(" HAVING ")
        myBuilder.Append(Me.HavingBuilder.ToString)
      End If
#End Region
#Region "ORDER BY ..."

      ' Same tie-break scheme as the select list: equal PrimaryOrder values keep insertion order.
      For index As Integer = 0 To Me.OrderByExpressions.Count - 1
        Me.OrderByExpressions(index).SecondaryOrder = index
      Next

      Dim firstOrderCriteria As Boolean = True
      ' The custom expression is emitted only when it is non-empty and the style flag allows it.
      ' It then leads the ORDER BY, and the collected fields follow it after a comma.
      If Me.CustomPrecedingOrderByExpression.Length > 0 AndAlso Me.AllowCustomPrecedingOrderByExpression Then
        firstOrderCriteria = False
        myBuilder.Append(" ORDER BY ")
        myBuilder.Append(Me.CustomPrecedingOrderByExpression)
      End If

      For Each myExpression As OrderByField In Me.OrderByExpressions.OrderBy(Function(e) e.PrimaryOrder).ThenBy(Function(e) e.SecondaryOrder)
        If firstOrderCriteria Then
          myBuilder.Append(" ORDER BY ")
          firstOrderCriteria = False
        Else
          myBuilder.Append(", ")
        End If
        myBuilder.Append(myExpression.QualifiedFieldName)
        ' Only Descending adds a suffix; every other direction relies on the SQL default ascending
        ' order.
        If myExpression.SortDirection = FieldInfo.SortDirectionType.Descending Then
          myBuilder.Append(" DESC")
        End If
      Next

#End Region
      Return myBuilder.ToString
    End Function

#End Region

#Region "Parameter values in runtime context"

    Public ReadOnly Property RuntimeParameterValues As RuntimeParameterValueCollection

#End Region

#Region "GetTableAlias und GetInputFieldParameterName"

    ''' <summary>
    ''' Repeated calls for the same node return the same alias. The number is taken before the node
    ''' is added, so the first alias in a root context is T0.
    ''' </summary>
    Public Overridable Function GetTableAlias(ByVal tableNode As TableNodeBase) As String
      If tableNode Is Nothing Then
        Throw New ArgumentNullException("tableNode")
      End If
      If Not Me.myTableAlias.ContainsKey(tableNode) Then
        Me.myTableAlias.Add(tableNode, "T" & Me.TableAliasCount.ToString)
      End If
      Return Me.myTableAlias(tableNode)
    End Function

    ''' <summary>
    ''' The parameter is created only on the first call for an InputField. Later calls return the
    ''' existing name even if they pass a different inputValue, and the stored value is not changed.
    ''' A Nothing value is stored as DBNull.
    ''' </summary>
    Public Overridable Function GetInputFieldParameterName(ByVal inputField As InputField, ByVal inputValue As Object) As String
      If inputField Is Nothing Then
        Throw New ArgumentNullException("inputField")
      End If
      If Not Me.myInputFieldParameterNames.ContainsKey(inputField) Then
        Dim myParameterName As String = "P" & Me.IncreaseAndGetParameterNumber.ToString
        Me.myInputFieldParameterNames.Add(inputField, myParameterName)
        ' The parameter type comes from the input field's underlying field definition.
        Dim myParameterValue As IDataParameter = (inputField.Field.CreateSqlServerParameter)
        myParameterValue.ParameterName = myParameterName
        If inputValue Is Nothing Then
          myParameterValue.Value = DBNull.Value
        Else
          myParameterValue.Value = inputValue
        End If
        Me.Command.Parameters.Add(myParameterValue)
      End If
      Return Me.myInputFieldParameterNames(inputField)
    End Function

    ''' <summary>
    ''' Works like GetInputFieldParameterName, but the parameter is typed after the primary key
    ''' field of the restriction's table, and its value is read from the restriction itself.
    ''' </summary>
    Public Function GetArbitraryRestrictionParameterName(ByVal restriction As ArbitraryRestriction) As String
      If restriction Is Nothing Then
        Throw New ArgumentNullException("restriction")
      End If
      If Not Me.myArbitraryRestrictionParameterNames.ContainsKey(restriction) Then
        Me.myArbitraryRestrictionParameterNames.Add(restriction, "P" & Me.IncreaseAndGetParameterNumber.ToString)
        Dim myParameterValue As IDataParameter = (restriction.Table.PrimaryKeyField.CreateSqlServerParameter)
        myParameterValue.ParameterName = Me.myArbitraryRestrictionParameterNames(restriction)
        ' Demand is called before Value is read, so the parameter is added only if this call
        ' returns without throwing.
        restriction.Demand(False)
        myParameterValue.Value = restriction.Value
        Me.Command.Parameters.Add(myParameterValue)
      End If
      Return Me.myArbitraryRestrictionParameterNames(restriction)

    End Function

#End Region

#Region "SuppressDuplicates, IgnoreArbitraryRestrictions und ContainsGroupCalculations"

    Public ReadOnly Property SuppressDuplicates As Boolean

    Public ReadOnly Property IgnoreArbitraryRestrictions As Boolean

    Public ReadOnly Property ContainsGroupCalculations As Boolean

    Public ReadOnly Property UseAllFields As Boolean

    Public ReadOnly Property Style As SqlStatementStyles

    ''' <summary>
    ''' Each style flag property tests a single bit of Style; any combination of flags may be set
    ''' together.
    ''' </summary>
    Public ReadOnly Property UseLiteralValuesForParameters As Boolean
      Get
        Return ((Me.Style And SqlStatementStyles.UseLiteralValuesForParameters) <> SqlStatementStyles.None)
      End Get
    End Property

    Public ReadOnly Property SupplementFieldsWithHumanReadableTextRepresentation As Boolean
      Get
        Return ((Me.Style And SqlStatementStyles.SupplementFieldsWithHumanReadableRepresentation) <> SqlStatementStyles.None)
      End Get
    End Property

    Public ReadOnly Property UseAsciiHumanReadableAliasNameSuffix As Boolean
      Get
        Return ((Me.Style And SqlStatementStyles.UseAsciiHumanReadableAliasNameSuffix) <> SqlStatementStyles.None)
      End Get
    End Property

#End Region

#Region "Functions"

    ''' <summary>
    ''' Never Nothing, because the main constructor replaces Nothing with an empty string and
    ''' subcontexts set it to empty.
    ''' </summary>
    Public ReadOnly Property CustomPrecedingOrderByExpression As String

    Public ReadOnly Property AllowCustomPrecedingOrderByExpression As Boolean
      Get
        Return ((Me.Style And SqlStatementStyles.AllowCustomPrecedingOrderByExpression) <> SqlStatementStyles.None)
      End Get
    End Property

    Public Function GetHumanReadableAliasNameSuffix() As String
      Return GetHumanReadableAliasNameSuffix(Me.Style)
    End Function

    ''' <summary>
    ''' Shared overload so that code holding only a style value can pick the same suffix. The ASCII
    ''' flag selects "2", and otherwise the Unicode subscript suffix is used.
    ''' </summary>
    Public Shared Function GetHumanReadableAliasNameSuffix(ByVal styles As SqlStatementStyles) As String
      If ((styles And SqlStatementStyles.UseAsciiHumanReadableAliasNameSuffix) <> SqlStatementStyles.None) Then
        Return AsciiHumanReadableAliasNameSuffix
      Else
        Return UnicodeHumanReadableAliasNameSuffix
      End If
    End Function

    ''' <summary>
    ''' Looks the value up by the field's identifier. When the collection returns Nothing, the
    ''' caller's default is returned instead of a value.
    ''' </summary>
    Public Function GetRuntimeParameterValue(ByVal inputField As InputField, ByVal defaultValue As Object) As Object
      If inputField Is Nothing Then
        Throw New ArgumentNullException("inputField")
      End If
      Dim myValue As RuntimeParameterValue = Me.RuntimeParameterValues(inputField.GetIdentifier)

      If myValue Is Nothing Then
        Return defaultValue
      Else
        Return myValue.Value
      End If
    End Function

#End Region

  End Class

End Namespace
