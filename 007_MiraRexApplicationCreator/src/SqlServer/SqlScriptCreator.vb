' Generates SQL Server script text and object names from the application description. Shared
' naming helpers build "dbo."-qualified names for tables, visibility views ("V_" prefix), find
' views, stored procedures, indexes and constraints. The instance script methods create a fresh
' SqlScriptBuilder for each call, feed it roles, tables, views and procedures, and return its
' text. GetSupportObjectsScript fixes the creation order: database, indexes, default-constraint
' names, visibility views, then procedures grouped by realization order. GetSearchScript assembles
' an ad hoc SELECT over a find view from search criteria, with an optional ORDER BY derived
' recursively from default indexes.
Imports System
Imports System.ComponentModel
Imports System.Data.SqlDbType
Imports System.Text

Namespace SqlServer

  ''' <summary>
  '''   Erzeugt SQL Scripts für Sql Server 2005
  ''' </summary>
  Public Class SqlScriptCreator

    ''' <summary>
    ''' Largest explicit length SQL Server accepts for nvarchar(n); longer text requires
    ''' nvarchar(max).
    ''' </summary>
    Public Const MaxNvarcharLength As Integer = 4000

    ''' <summary>
    ''' Appends sort entries for the default index of vt's table. orderByFields and the ByRef first
    ''' flag are shared across the recursive calls, so each field is emitted at most once and
    ''' IndentOrderBy runs only before the very first entry. Example: a default index (Customer
    ''' reference, Date descending), where Customer's table is in the view and its default index is
    ''' on Name, yields the entries "Name, Date DESC", using the view's display-field names. If no
    ''' field qualifies, nothing is appended.
    ''' </summary>
    Private Sub AddSelectViewOrderByFields(ByVal orderByFields As Hashtable, ByVal builder As SqlScriptBuilder, ByVal vt As ViewTable, ByVal fullyqualified As Boolean, ByRef first As Boolean)
      With builder
        For Each index As IndexField In vt.Table.DefaultIndex.Fields

          ' The field is recorded before any recursion, so the same field reached again through
          ' another reference path is skipped.
          If orderByFields.Contains(index.Field) = False Then
            orderByFields.Add(index.Field, index.Field)

            Dim needsFieldName As Boolean
            ' A reference field whose master table is joined in the same view part is replaced by
            ' the master table's own default-index fields, so rows sort by the referenced record's
            ' index fields rather than by the reference column itself.
            If TypeOf index.Field Is MiraRex.ApplicationCreator.FieldTypes.ReferenceField Then
              Dim refField As ViewTable
              refField = vt.Parent.ViewTables(CType(index.Field, MiraRex.ApplicationCreator.FieldTypes.ReferenceField).MasterTable)

              ' The master table is not part of this view, so the reference field itself is used
              ' for sorting.
              If refField Is Nothing Then
                needsFieldName = True
              Else
                AddSelectViewOrderByFields(orderByFields, builder, refField, fullyqualified, first)
                needsFieldName = False
              End If
            Else
              needsFieldName = True
            End If

            If needsFieldName Then
              ' Fields that are not among vt's display fields are dropped from the ordering
              ' without error; the appended name is the view field's name, not the table column
              ' name.
              Dim addField As ViewField = vt.DisplayFields.Find(index.Field)
              If Not (addField Is Nothing) Then
                ' Only the first entry across all recursion levels starts a new line with the
                ' ORDER BY indentation; later entries are comma-separated on the same line.
                If first Then
                  .Line()
                  .IndentOrderBy()
                  first = False
                Else
                  .Append(", ")
                End If
                .Append(addField.Name)
                If index.Ordering = IndexField.IndexFieldOrdering.Descending Then
                  .Append(" DESC")
                End If
              End If
            End If
          End If

        Next
      End With
    End Sub

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters")> _
    Public Shared Function GetFieldName(ByVal field As Field, ByVal tableAliasName As String) As String
      ' Produces "alias.FieldName" without quoting; for example, alias "T1" and field "Id" give
      ' "T1.Id".
      Return tableAliasName + "." + field.Name
    End Function

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters")> _
    Public Shared Function GetFindViewName(ByVal findView As View) As String
      Return "dbo." + findView.Name
    End Function

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters")> _
    Public Shared Function GetVisibilityViewName(ByVal table As Table) As String
      ' For example, table "Order" maps to the view "dbo.V_Order".
      Return "dbo.V_" + table.Name
    End Function

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters")> _
    Public Shared Function GetFieldName(ByVal field As Field, ByVal qualifiedWithTableName As Boolean, ByVal useNativeTable As Boolean) As String
      ' When qualified, the prefix is either the native table or its visibility view; otherwise
      ' the bare field name is returned.
      If qualifiedWithTableName Then
        If useNativeTable Then
          Return GetNativeTableName(field.Parent) + "." + field.Name
        Else
          Return GetVisibilityViewName(field.Parent) + "." + field.Name
        End If
      Else
        Return field.Name
      End If
    End Function

    ''' <summary>
    ''' Maps an operation to the suffix appended to generated procedure names; any value not listed
    ''' throws ArgumentException.
    ''' </summary>
    Public Shared Function GetStyleSuffix(ByVal style As Operations) As String
      Select Case style
        Case Operations.SelectFromAllTables
          Return "Select"
        Case Operations.InsertIntoFirstTable
          Return "Insert"
        Case Operations.UpdateFirstTable
          Return "Update"
        Case Operations.DeleteFromFirstTable
          Return "Delete"
        Case Operations.ImportIntoFirstTable
          Return "Import"
        Case Else
          Throw New ArgumentException("Unknown style.", "style")
      End Select
    End Function

    ''' <summary>
    ''' For example, view "Customer" with UpdateFirstTable gives "dbo.CustomerUpdate".
    ''' </summary>
    Public Shared Function GetStoredProcedureName(ByVal viewName As String, ByVal style As Operations) As String
      Return "dbo." + viewName + GetStyleSuffix(style)
    End Function

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters")> _
    Public Shared Function GetStoredProcedureName(ByVal view As View, ByVal style As Operations) As String
      Return GetStoredProcedureName(view.Name, style)
    End Function

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters")> _
    Public Shared Function GetEditStoredProcedureName(ByVal table As Table, ByVal style As Operations) As String
      ' Edit procedures are named after the table rather than a view, using the same suffix
      ' scheme.
      Return GetStoredProcedureName(table.Name, style)
    End Function

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters")> _
    Public Shared Function GetStoredProcedureName(ByVal proc As Procedure) As String
      Return "dbo." + proc.Name
    End Function

    Friend Shared Function GetObjectName(ByVal serverSideName As String) As String
      Return "dbo." + serverSideName
    End Function

    Public Shared Function GetObjectName(ByVal identifier As Identifier) As String
      Return "dbo." + identifier.Name
    End Function

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters")> _
    Public Shared Function GetNativeTableName(ByVal table As Table) As String
      Return "dbo." + table.Name
    End Function

    ''' <summary>
    ''' Index names concatenate the field names without a separator; for example, fields FirstName
    ''' and LastName give "FirstNameLastName". Left cuts the result to SQL Server's 128-character
    ''' identifier limit.
    ''' </summary>
    Public Shared Function GetIndexName(ByVal index As Index) As String
      Dim builder As New StringBuilder
      For Each ixf As IndexField In index.Fields
        builder.Append(ixf.Field.Name)
      Next

      'Servername limit
      Return Left(builder.ToString, 128)
    End Function

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters")> _
    Public Shared Function GetIfIndexExistsScript(ByVal table As Table, ByVal index As Index, ByVal ifNotExists As Boolean) As String

      ' With ifNotExists set, the guard reads "IF NOT EXISTS(...)".
      Dim notPhrase As String
      If ifNotExists Then
        notPhrase = "NOT "
      Else
        notPhrase = String.Empty
      End If

      ' Single quotes in the table and index names are doubled so they stay inside the N'...'
      ' literals. The lookup matches sys.objects by name only. The trailing newline lets the
      ' caller append the guarded statement on the next line.
      Return String.Format( _
        "IF {0}EXISTS(SELECT * FROM sys.objects AS O INNER JOIN sys.indexes AS I ON I.object_id = O.object_id WHERE o.name = N'{1}' AND i.Name = N'{2}'){3}", _
        notPhrase, _
        Replace(table.Name, "'", "''"), _
        Replace(GetIndexName(index), "'", "''"), _
        Environment.NewLine _
      )

    End Function

    Public Shared Function GetCreateIndexScript(ByVal index As Index) As String
      Dim sql As New StringBuilder

      ' Side effect: the index is marked as realized as soon as its script is generated, before
      ' the script is executed anywhere.
      index.IsRealized = True

      sql.Append("CREATE")
      If index.Unique Then
        sql.Append(" UNIQUE")
      End If
      ' Reference comparison with the parent's DefaultIndex decides between CLUSTERED and
      ' NONCLUSTERED.
      If index Is index.Parent.DefaultIndex Then
        'By convention, only the default index is clustered.
        sql.Append(" CLUSTERED")
      Else
        sql.Append(" NONCLUSTERED")
      End If

      ' Example: a unique default index on table Person over LastName and FirstName descending
      ' yields "CREATE UNIQUE CLUSTERED INDEX LastNameFirstName ON dbo.Person(LastName, FirstName
      ' DESC);".
      sql.Append(" INDEX ")
      sql.Append(GetIndexName(index))

      sql.Append(" ON ")
      sql.Append(GetNativeTableName(index.Parent))
      sql.Append("(")
      Dim first As Boolean = True
      For Each ixf As IndexField In index.Fields
        If first Then
          first = False
        Else
          sql.Append(", ")
        End If
        sql.Append(ixf.Field.Name)
        If ixf.Ordering = IndexField.IndexFieldOrdering.Descending Then
          sql.Append(" DESC")
        End If
      Next
      sql.Append(");")
      Return sql.ToString

    End Function

    Public Shared Function GetCheckConstraintName( _
        ByVal tableName As String, _
        ByVal fieldName As String) As String

      ' Empty strings are rejected with ArgumentNullException, just as Nothing is.
      If String.IsNullOrEmpty(tableName) Then
        Throw New ArgumentNullException("tableName")
      ElseIf String.IsNullOrEmpty(fieldName) Then
        Throw New ArgumentNullException("fieldName")
      End If

      Dim table As New Identifier(tableName)
      Dim field As New Identifier(fieldName)
      ' The pattern is "CK_" + table + "_" + field, using the names as the Identifier objects
      ' report them.
      Return "CK_" + table.Name + "_" + field.Name
    End Function

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters")> _
    Public Shared Function GetCheckConstraintName( _
        ByVal table As Table, _
        ByVal field As Field) As String
      Return GetCheckConstraintName(table.Name, field.Name)
    End Function

    Public Shared Function GetCheckConstraintName( _
        ByVal field As Field) As String
      ' The table part of the name comes from the field's parent table.
      Return GetCheckConstraintName(field.Parent, field)
    End Function

    Public Shared Function GetDefaultConstraintName( _
        ByVal field As Field) As String
      Return GetDefaultConstraintName(field.Parent, field)
    End Function

    Public Shared Function GetDefaultConstraintName( _
        ByVal tableName As String, _
        ByVal fieldName As String) As String

      If String.IsNullOrEmpty(tableName) Then
        Throw New ArgumentNullException("tableName")
      ElseIf String.IsNullOrEmpty(fieldName) Then
        Throw New ArgumentNullException("fieldName")
      End If

      Dim table As New Identifier(tableName)
      Dim field As New Identifier(fieldName)
      ' Same scheme as the check constraint name, with the "DF_" prefix.
      Return "DF_" + table.Name + "_" + field.Name
    End Function

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters")> _
    Public Shared Function GetDefaultConstraintName(ByVal table As Table, ByVal field As Field) As String
      Return GetDefaultConstraintName(table.Name, field.Name)
    End Function

    Public Shared Function GetReferenceConstraintName(ByVal field As MiraRex.ApplicationCreator.FieldTypes.ReferenceField) As String
      Return GetReferenceConstraintName(field.Parent, field)
    End Function

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters")> _
    Public Shared Function GetReferenceConstraintName(ByVal table As Table, ByVal field As MiraRex.ApplicationCreator.FieldTypes.ReferenceField) As String
      ' The name also includes the referenced master table.
      Return GetReferenceConstraintName(table.Name, field.Name, field.MasterTable.Name)
    End Function

    Public Shared Function GetReferenceConstraintName(ByVal parentTableName As String, ByVal referenceFieldName As String, ByVal masterTableName As String) As String
      Dim parentTable As New Identifier(parentTableName)
      Dim sourceField As New Identifier(referenceFieldName)
      Dim targetTable As New Identifier(masterTableName)
      ' Pattern is "FK_" + parent table + "_" + reference field + "_" + master table + "_ID".
      Dim name As String = "FK_" + parentTable.Name + "_" + sourceField.Name + "_" + targetTable.Name + "_ID"
      ' Truncated to 128 characters to stay within SQL Server's identifier length.
      If name.Length > 128 Then
        name = name.Substring(0, 128)
      End If
      Return name
    End Function

    ''' <summary>
    ''' Builds the parameter list for the generated procedure of a view and operation; an operation
    ''' not matched by any case yields an empty collection.
    ''' </summary>
    Public Shared Function GetStoredProcedureParameters(ByVal view As View, ByVal style As Operations) As StoredProcedureParameterCollection
      Dim parameterList As New StoredProcedureParameterCollection

      Select Case style
        Case Operations.SelectFromAllTables
          ' Filter parameters come from every view part, but arbitrary restrictions come only from
          ' the first part.
          For Each viewPart As ViewPart In view.ViewParts
            parameterList.AddFilterFields(viewPart)
          Next
          parameterList.AddArbitraryRestrictions(view.ViewParts(0))
        Case Operations.InsertIntoFirstTable, _
             Operations.UpdateFirstTable, _
             Operations.ImportIntoFirstTable
          ' Insert, update and import work only on the first table of the first view part.
          With view.ViewParts(0).ViewTables(0)
            ' Import returns the primary key as an output parameter, while insert and update take
            ' it as input.
            If style = Operations.ImportIntoFirstTable Then
              parameterList.Add(.Table.PrimaryKeyField, FieldParameterNameStyle.SimpleOutput, False)
            Else
              parameterList.Add(.Table.PrimaryKeyField, FieldParameterNameStyle.SimpleInput, False)
            End If
            ' In all three of these operations, the timestamp field is an output parameter.
            parameterList.Add(.Table.TimeStampedField, FieldParameterNameStyle.SimpleOutput, False)
            For Each viewField As ViewField In .DisplayFields
              ' Only user fields become parameters: server-determined ones are outputs and all
              ' others are inputs.
              If viewField.IsUserField Then
                If viewField.Field.IsServerDetermined Then
                  parameterList.Add(viewField.Field, FieldParameterNameStyle.SimpleOutput, False)
                Else
                  parameterList.Add(viewField.Field, FieldParameterNameStyle.SimpleInput, False)
                End If
              End If
            Next
          End With
        Case Operations.DeleteFromFirstTable
          With view.ViewParts(0).ViewTables(0).Table
            ' Delete takes only the primary key and timestamp fields.
            parameterList.Add(.PrimaryKeyField, False, False, True)
            parameterList.Add(.TimeStampedField, False, False, True)
          End With
        Case Operations.SelectFromAllTables Or Operations.InsertIntoFirstTable
          'Sonderregelung Import... Not yet supported.
      End Select

      Return parameterList

    End Function

    ''' <summary>
    ''' All role scripts accumulate in one builder, in the order description.Roles yields them.
    ''' </summary>
    Public Function GetRolesScript(ByVal description As ApplicationDescription) As String
      Dim builder As New SqlScriptBuilder
      For Each role As Role In description.Roles
        builder.AppendRoleScript(role)
      Next
      Return builder.ToString
    End Function

    ''' <summary>
    ''' Returns a T-SQL boolean expression for embedding in generated code. Single quotes in the
    ''' role name are doubled, so a role named Sales'Admin stays inside the literal. With
    ''' AllowSysAdminServerRole, members of the sysadmin server role also pass.
    ''' </summary>
    Public Shared Function GetCurrentUserIsInRoleExpression(ByVal role As Role) As String
      If role Is Nothing Then
        Throw New ArgumentNullException("role")
      End If
      If role.AllowSysAdminServerRole Then
        Return String.Format("(IS_MEMBER('{0}') = 1 OR IS_SRVROLEMEMBER('sysadmin') = 1)", Replace(role.Name, "'", "''"))
      Else
        Return String.Format("(IS_MEMBER('{0}') = 1)", Replace(role.Name, "'", "''"))
      End If
    End Function

    Public Function GetTableScript(ByVal table As Table) As String
      Dim builder As New SqlScriptBuilder
      builder.AppendTableScript(table)
      Return builder.ToString
    End Function

    ''' <summary>
    ''' The database script comes first, followed by each table in the order TablesInCreatableOrder
    ''' yields.
    ''' </summary>
    Public Function GetTablesScript(ByVal description As ApplicationDescription) As String
      Dim builder As New SqlScriptBuilder
      builder.AppendDatabaseScript(description)
      For Each table As Table In description.Database.TablesInCreatableOrder
        builder.AppendTableScript(table)
      Next
      Return builder.ToString
    End Function

    Public Function GetSupportObjectsScript(ByVal description As ApplicationDescription) As String

      Dim builder As New SqlScriptBuilder

      builder.AppendDatabaseScript(description)
      builder.AppendEnsureIndexesScript(description)
      builder.AppendFixDefaultConstraintNamesScript(description)

      'Erst Views anlegen, da sie ggf. von Funktionen abhängen
      For Each table As Table In description.Database.TablesInCreatableOrder
        builder.AppendVisibilityView(table)
      Next

      ' The bounds start at the extreme values so the first procedure sets both of them.
      Dim orderFrom As Integer = Integer.MaxValue
      Dim orderTo As Integer = Integer.MinValue
      For Each proc As Procedure In description.Database.Procedures
        If proc.RealizationOrder < orderFrom Then
          orderFrom = proc.RealizationOrder
        End If
        If proc.RealizationOrder > orderTo Then
          orderTo = proc.RealizationOrder
        End If
      Next

      ' The range is widened to include 0 because the simple view scripts are emitted only at
      ' level 0. With no procedures, both bounds become 0 and the loop still runs once. Example:
      ' realization orders 2 and 5 give levels 0 through 5.
      If orderFrom > 0 Then
        orderFrom = 0
      End If
      If orderTo < 0 Then
        orderTo = 0
      End If

      ' Within each level, the order is server functions, then (at level 0 only) the view scripts,
      ' then select-view procedures, inline table functions and finally all remaining usages.
      ' Lower levels and earlier groups of the same level are therefore scripted first.
      For i As Integer = orderFrom To orderTo
        'ServerFunctions: Alle
        For Each proc As Procedure In description.Database.Procedures
          If proc.Usage = ProcedureUsage.ServerFunction AndAlso proc.RealizationOrder = i Then
            builder.AppendStoredProcedureScript(proc)
          End If
        Next

        'Einfache Views: SelectFromAllTables, InsertIntoFirstTable, UpdateFirstTable, DeleteFromFirstTable
        If i = 0 Then
          For Each view As View In description.Database.Views
            ' Find-only views get a plain view script. Other views get a select procedure and,
            ' unless SelectOnly is set, insert, update, delete and import procedures as well.
            If view.FindOnly Then
              builder.AppendViewScript(view)
            Else
              builder.AppendStoredProcedureScript(view, Operations.SelectFromAllTables)
              If view.SelectOnly = False Then
                builder.AppendStoredProcedureScript(view, Operations.InsertIntoFirstTable)
                builder.AppendStoredProcedureScript(view, Operations.UpdateFirstTable)
                builder.AppendStoredProcedureScript(view, Operations.DeleteFromFirstTable)
                builder.AppendStoredProcedureScript(view, Operations.ImportIntoFirstTable)
              End If
            End If
          Next
        End If

        'Select views
        For Each proc As Procedure In description.Database.Procedures
          If proc.Usage = ProcedureUsage.SelectView AndAlso proc.RealizationOrder = i Then
            builder.AppendStoredProcedureScript(proc)
          End If
        Next

        'InlineTableFunctions
        For Each proc As Procedure In description.Database.Procedures
          If proc.Usage = ProcedureUsage.ServerInlineTableFunction AndAlso proc.RealizationOrder = i Then
            builder.AppendStoredProcedureScript(proc)
          End If
        Next

        'Alle ohne Sonderregelung (ClientMethod, WorkflowAction, WorkflowCondition, Extension)
        For Each proc As Procedure In description.Database.Procedures
          If proc.Usage <> ProcedureUsage.SelectView _
          AndAlso proc.Usage <> ProcedureUsage.ServerFunction _
          AndAlso proc.Usage <> ProcedureUsage.ServerInlineTableFunction _
          AndAlso proc.RealizationOrder = i Then
            builder.AppendStoredProcedureScript(proc)
          End If
        Next

      Next

      Return builder.ToString

    End Function

    Public Function GetSearchScript(ByVal criteria As SearchCriteriaCollection) As String
      Return GetSearchScript(criteria, Nothing)
    End Function

    ''' <summary>
    ''' When no fields are given, the result columns are the primary key's display field plus every
    ''' display field of the first view part that is not a system, reference or row-sequence field.
    ''' </summary>
    Public Function GetSearchScript(ByVal criteria As SearchCriteriaCollection, ByVal fieldsToReturn() As ViewField) As String

      Dim returnFieldsArr() As ViewField

      If fieldsToReturn Is Nothing OrElse fieldsToReturn.Length = 0 Then
        Dim returnFields As New List(Of ViewField)
        returnFields.Add(criteria.FindView.FindDisplayField(criteria.FindView.ViewParts(0).ViewTables(0).Table.PrimaryKeyField))
        For Each vt As ViewTable In criteria.FindView.ViewParts(0).ViewTables
          For Each vf As ViewField In vt.DisplayFields
            'Don't list system fields, reference fields, or sequencing field
            If vf.Field.IsSystemField Or TypeOf vf.Field Is MiraRex.ApplicationCreator.FieldTypes.ReferenceField Or vf.Field Is vt.Table.RowSequenceField Then
              'Do nothing
            Else
              returnFields.Add(vf)
            End If
          Next
        Next
        ' ReDim to Count - 1 sizes the array to the list length before CopyTo fills it.
        ReDim returnFieldsArr(returnFields.Count - 1)
        returnFields.CopyTo(returnFieldsArr)
      Else
        returnFieldsArr = fieldsToReturn
      End If

      Dim sqlBuilder As New SqlScriptBuilder(True)
      With sqlBuilder
        .IndentSelect()
        ' TOP is emitted only for a positive MaxRows; for example, 50 gives "TOP 50 ", while 0 or
        ' less returns all rows.
        If criteria.MaxRows > 0 Then
          .Append("TOP ")
          .Append(criteria.MaxRows.ToString())
          .Append(" ")
        End If
        ' Names are treated as qualified when the first view part joins more than one table; the
        ' flag is handed to the ordering helper.
        Dim qualifyNames As Boolean = (criteria.FindView.ViewParts(0).ViewTables.Count > 1)
        Dim first As Boolean = True
        For Each criterionField As ViewField In returnFieldsArr
          ' Every requested field must belong to the find view, otherwise ArgumentException is
          ' thrown. Columns after the first are placed on new comma-separated lines.
          If criteria.FindView.Contains(criterionField, True, True) Then
            If first Then
              first = False
            Else
              .LineComma()
              .Indent()
            End If
            .Append(criterionField.Name)
          Else
            Throw New ArgumentException("fieldsToReturn kann nur Felder aus criteria.FindView enthalten.")
          End If
        Next
        .Line()
        .IndentFrom()
        .Append(GetFindViewName(criteria.FindView))
        first = True
        ' Parameter numbers must be assigned before any criterion renders its expression.
        criteria.FillParameterNumbers()
        ' Each criterion is wrapped in parentheses and joined with AND, so an OR inside one
        ' criterion cannot bind across the others. An empty collection produces no WHERE clause.
        For Each criterion As SearchCriteriaBase In criteria
          If first Then
            .Line()
            .IndentWhere()
            first = False
          Else
            .Line()
            .Indent()
            .Append("AND ")
          End If
          .Append("(")
          .Append(criterion.GetSqlServerExpression(New SqlServerCriteriaStatementStyle(String.Empty, False)))
          .Append(")")
        Next
        ' Sorting follows the default index of the first table of the first view part, starting
        ' with an empty set of already-ordered fields.
        If criteria.SortedResults Then
          first = True
          Dim orderByFields As New Hashtable
          AddSelectViewOrderByFields(orderByFields, sqlBuilder, criteria.FindView.ViewParts(0).ViewTables(0), qualifyNames, first)
        End If
        .Append(";")
      End With
      Return sqlBuilder.ToString

    End Function

    ''' <summary>
    ''' Resolves the object a condition reads from. InsertParameter is accepted by GetFieldSource
    ''' but throws here.
    ''' </summary>
    Overloads Shared Function GetTableSource(ByVal table As Table, ByVal source As ISqlServerCondition.FieldSource) As String
      Select Case source
        Case ISqlServerCondition.FieldSource.NativeTable
          Return GetNativeTableName(table)
        Case ISqlServerCondition.FieldSource.VisibilityView
          Return GetVisibilityViewName(table)
        Case ISqlServerCondition.FieldSource.FindView
          Return GetFindViewName(table.FindView)
        Case Else
          Throw New ArgumentException("Nur NativeTable, FindView und VisibilityView werden unterstützt.", "source")
      End Select
    End Function

    Overloads Shared Function GetFieldSource(ByVal field As Field, ByVal source As ISqlServerCondition.FieldSource) As String
      Select Case source
        Case ISqlServerCondition.FieldSource.NativeTable
          Return GetNativeTableName(field.Parent) + "." + field.Name
        Case ISqlServerCondition.FieldSource.VisibilityView
          Return GetVisibilityViewName(field.Parent) + "." + field.Name
        Case ISqlServerCondition.FieldSource.InsertParameter
          ' Insert parameters are addressed as "@" plus the field name, for example "@Name".
          Return "@" + field.Name
        Case ISqlServerCondition.FieldSource.FindView
          ' In a find view, the field is addressed by its display-field name, which can differ
          ' from the table column name.
          Return GetFindViewName(field.Parent.FindView) + "." + field.Parent.FindView.FindDisplayField(field).Name
        Case Else
          Throw New ArgumentException("Unknown source.", "source")
      End Select
    End Function

    ''' <summary>
    ''' Maps a comparison to its T-SQL operator; StringLike yields LIKE, and the caller supplies the
    ''' pattern.
    ''' </summary>
    Public Shared Function GetComparisonOperator(ByVal comparison As ComparisonType) As String
      Select Case comparison
        Case ComparisonType.Equals
          Return "="
        Case ComparisonType.GreaterOrEqual
          Return ">="
        Case ComparisonType.GreaterThan
          Return ">"
        Case ComparisonType.SmallerOrEqual
          Return "<="
        Case ComparisonType.SmallerThan
          Return "<"
        Case ComparisonType.StringLike
          Return "LIKE"
        Case ComparisonType.Unequals
          Return "<>"
        Case Else
          Throw New InvalidOperationException("Unknown Operator.")
      End Select
    End Function

  End Class

End Namespace
