Imports System.Globalization
Imports System.Collections.Specialized
Imports Microsoft.VisualBasic
Imports MiraRex.Utilities
Imports MiraRex.Utilities.Exceptions
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.TableTypes
Imports System.Text
Imports MiraRex.ApplicationCreator.SearchCriteriaTypes

Namespace FindViewSupplementTypes

#Region "RowIsReferenced"


    ''' <summary>
    ''' Builds a subquery that joins the find views along a chain of references. It returns the
    ''' column of the first find view that points to the main table, restricted by the filter
    ''' fields.
    ''' </summary>
    <Serializable()>
    Public Class RowIsReferenced
        Inherits RowIsInQueryBase

#Region "Fields data type definitions"

        Private myReferencesToMainTable As ReferenceField()
        Private myReferenceOnly As Boolean
        ' each criteria item will be a field.
        Private myFilterFields As New List(Of Field)
        Private myComparison As ComparisonType = ComparisonType.Equals
        Private myTranslateToSqlWildcardsInStringLikeCondition As Boolean = True
        Private myAppendWildcardInStringLikeCondition As Boolean = True

#End Region

#Region "Creators"

        ''' <summary>
        ''' A Supplemental Search Criteria that searches in a row in foreign table,
        ''' which is referenced by a linear chain of references to the current
        ''' Searchs the direct reference points to the search table.
        ''' </summary>
        ''' <param name="name">The unique name of the Criteria.</param>
        ''' <param name="filterField">The Field which is filtered.</param>
        ''' <param name="referencesToMainTable">The references in reverse order.</param>
        Public Sub New(ByVal name As String, ByVal filterField As Field, ByVal ParamArray referencesToMainTable() As ReferenceField)
            ' referencesToMainTable(0) and filterField are used here, before NewInternal checks
            ' them. A Nothing or empty array therefore fails here, not with the
            ' ArgumentNullException from NewInternal.
            MyBase.New(name, referencesToMainTable(0).MasterTable, filterField.Clone(True))
            NewInternal(filterField, ComparisonType.Equals, referencesToMainTable)
        End Sub


        ''' <summary>
        ''' A Supplemental Search Criteria that searches in a row in foreign table,
        ''' which is referenced by a linear chain of references to the current
        ''' </summary>
        ''' <param name="name">The unique name of the Criteria.</param>
        ''' <param name="filterField">The Field which is filtered. E.g. a <see cref="BooleanField" /> or a <see cref="FieldTypes.RangeValidatingField" />.</param>
        ''' <param name="referencesToMainTable">The references in reverse order (z.B. Main-FK1-T1-FK2-T2, then the reference to the FK1 the first, the reference to the FK2 the third parameter).</param>
        Public Sub New(ByVal name As String, ByVal filterField As Field, _
                       ByVal comparison As ComparisonType, _
                       ByVal ParamArray referencesToMainTable() As ReferenceField)

            MyBase.New(name, referencesToMainTable(0).MasterTable, filterField.Clone(True))
            ' Check parameters
            Select Case comparison
                ' Equals and Unequals accept any field type.
                Case ComparisonType.Equals, ComparisonType.Unequals
                    ' No Restrictions
                Case ComparisonType.StringLike
                    If Not TypeOf filterField Is StringField Then Throw New ArgumentException("ComparisonType.StringLike is only supported for StringFields.")
                Case Else
                    ' Every comparison other than Equals, Unequals and StringLike requires a
                    ' RangeValidatingField.
                    If Not TypeOf filterField Is RangeValidatingField Then Throw New ArgumentException("This comparison type is only supported for RangeValidatingFields.")
            End Select

            ' Call internal constructor
            NewInternal(filterField, comparison, referencesToMainTable)
        End Sub

        ''' <summary>
        ''' A Supplemental Search Criteria that searches in a row in foreign table,
        ''' which is referenced by a linear chain of references to the current
        ''' </summary>
        ''' <param name="name">The unique name of the Criteria.</param>
        ''' <param name="templateField">A Field which is used to get the criteria values from the user, usually not part of table.</param>
        ''' <param name="comparison">The comparison type.</param>
        ''' <param name="targetFields">The Fields of the foreign table that are filtered. E.g. a <see cref="BooleanField" /> or a <see cref="FieldTypes.RangeValidatingField" />.</param>
        ''' <param name="referencesToMainTable">The references in reverse order (z.B. Main-FK1-T1-FK2-T2, then the reference to the FK1 the first, the reference to the FK2 the third parameter).</param>
        Public Sub New(ByVal name As String, ByVal templateField As Field, _
                       ByVal comparison As ComparisonType, _
                       ByVal targetFields As System.Collections.ObjectModel.Collection(Of Field), _
                       ByVal ParamArray referencesToMainTable() As ReferenceField)

            ' The base gets a clone of the first target field, while the checks below test
            ' templateField. An empty targetFields fails here, before NewInternal can report it.
            MyBase.New(name, referencesToMainTable(0).MasterTable, targetFields(0).Clone(True))

            ' Check parameters
            Select Case comparison
                Case ComparisonType.Equals, ComparisonType.Unequals
                    ' No Restrictions
                Case ComparisonType.StringLike
                    If Not TypeOf templateField Is StringField Then Throw New ArgumentException("ComparisonType.StringLike is only supported for StringFields.")
                Case Else
                    If Not TypeOf templateField Is RangeValidatingField Then Throw New ArgumentException("This comparison type is only supported for RangeValidatingFields.")
            End Select
            NewInternal(templateField, comparison, targetFields, referencesToMainTable)
        End Sub

        ''' <summary>
        ''' Checks the reference chain and the filter field, then stores a single filter field.
        ''' </summary>
        Private Sub NewInternal(ByVal filterField As Field, _
                       ByVal comparison As ComparisonType, _
                       ByVal ParamArray referencesToMainTable() As ReferenceField)
            ' Save comparison
            myComparison = comparison

            ' Check referencesToMainTable
            If referencesToMainTable Is Nothing OrElse referencesToMainTable.Length = 0 OrElse referencesToMainTable(0) Is Nothing Then Throw New ArgumentNullException("referenceToMainTable")

            ' Check propper reference chain and that there is no self reference
            Dim lastReference As Table = referencesToMainTable(0).MasterTable
            ' Each reference must touch the table reached so far on one side, and the walk moves
            ' to its other end, so the chain may run up or down. The first element always passes
            ' the first branch, because lastReference starts at its own MasterTable.
            For Each reference As ReferenceField In referencesToMainTable
                If reference Is Nothing Then Throw New ArgumentNullException("referencesToMainTable", "referencesToMainTable must not contain empty elements.")
                If reference.MasterTable Is lastReference Then
                    lastReference = reference.Parent
                ElseIf reference.Parent Is lastReference Then
                    lastReference = reference.MasterTable
                Else
                    Throw New ArgumentException("referencesToMainTable must contain a linear chain of references.", "referencesToMainTable")
                End If
            Next

            ' Check filterField
            If filterField Is Nothing Then Throw New ArgumentNullException("filterField")
            ' The filter is applied in the find view of the last reference. A field of either
            ' table of that reference is accepted.
            Dim referenceInQuery As ReferenceField = referencesToMainTable(referencesToMainTable.Length - 1)
            ' A field with no Parent, such as the BooleanField made by RowHasChild, skips the
            ' table check.
            Dim isExternalField As Boolean = filterField.Parent Is Nothing

            If referenceInQuery.Parent IsNot filterField.Parent AndAlso referenceInQuery.MasterTable IsNot filterField.Parent AndAlso Not isExternalField Then
                Throw New ArgumentException("referenceToMainTable and filterfield must belong or point to the same table.")
            End If
            myFilterFields.Add(filterField)

            ' Save referencesToMainTable
            Me.myReferencesToMainTable = referencesToMainTable
        End Sub

        ''' <summary>
        ''' Overload for several target fields, which are matched against one value entered in
        ''' templateField.
        ''' </summary>
        Private Sub NewInternal(ByVal templateField As Field, _
                       ByVal comparison As ComparisonType, _
                       ByVal targetFields As System.Collections.ObjectModel.Collection(Of Field), _
                       ByVal ParamArray referencesToMainTable() As ReferenceField)
            ' Save comparison
            myComparison = comparison

            ' Check referencesToMainTable
            If referencesToMainTable Is Nothing OrElse referencesToMainTable.Length = 0 Then Throw New ArgumentNullException("referenceToMainTable")

            ' Check propper reference chain and that there is no self reference
            Dim lastReference As Table = referencesToMainTable(0).MasterTable
            For Each reference As ReferenceField In referencesToMainTable
                If reference Is Nothing Then Throw New ArgumentNullException("referencesToMainTable", "referencesToMainTable must not contain empty elements.")
                If reference.MasterTable Is lastReference Then
                    lastReference = reference.Parent
                ElseIf reference.Parent Is lastReference Then
                    lastReference = reference.MasterTable
                Else
                    Throw New ArgumentException("referencesToMainTable must contain a linear chain of references.", "referencesToMainTable")
                End If
            Next

            ' Check filterField
            If targetFields Is Nothing OrElse targetFields.Count = 0 Then Throw New ArgumentNullException("targetFields")
            Dim referenceInQuery As ReferenceField = referencesToMainTable(referencesToMainTable.Length - 1)
            For Each targetField As Field In targetFields
                If targetField Is Nothing Then Throw New ArgumentException("targetFields must not contain Nothing.")
                ' Data types are compared by their ToString text.
                If targetField.DataType.ToString <> templateField.DataType.ToString Then Throw New ArgumentException("targetFields must refer to same FieldType as templateField.")
                ' Stricter than the single-field overload: target fields must belong to the last
                ' reference's Parent table, not to its MasterTable.
                If targetField.Parent IsNot referenceInQuery.Parent Then Throw New ArgumentException("targetFields must refer to same MasterTable.")
                ' Each target field becomes one condition; GetSelectStatement joins them with OR.
                myFilterFields.Add(targetField)
            Next

            ' Save referencesToMainTable
            Me.myReferencesToMainTable = referencesToMainTable
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Determines whether wildcards in SelectionCriterias of type
        ''' <see cref="ComparisonType.StringLike" /> are translated from
        ''' asterisk ("*") and question mark ("?") into the SQL equivalents
        ''' percent ("%") and underscore ("_"). True by default.
        ''' </summary>
        Public Property TranslateToSqlWildcardsInStringLikeCondition() As Boolean
            Set(ByVal value As Boolean)
                myTranslateToSqlWildcardsInStringLikeCondition = value
            End Set
            Get
                Return myTranslateToSqlWildcardsInStringLikeCondition
            End Get
        End Property

        ''' <summary>
        ''' Determines whether a wildcard ("%") is automatically appended
        ''' to a SelectionCriterion with ComparisonType.StringLike. True by default.
        ''' </summary>
        Public Property AppendWildcardInStringLikeCondition() As Boolean
            Set(ByVal value As Boolean)
                myAppendWildcardInStringLikeCondition = value
            End Set
            Get
                Return myAppendWildcardInStringLikeCondition
            End Get
        End Property

        ''' <summary>
        ''' Determines whether only the existence of a reference is checked,
        ''' without filtering by the filter fields.
        ''' </summary>
        Protected Property ReferenceOnly() As Boolean
            Get
                Return myReferenceOnly
            End Get
            Set(ByVal value As Boolean)
                myReferenceOnly = value
            End Set
        End Property

#End Region

#Region "RowIsInQueryBase"

        ''' <summary>
        ''' First collects, per reference, its find view, ID column and connection column. Then it
        ''' joins them in the same order. Both loops must decide the direction the same way, or the
        ''' indexes no longer match.
        ''' </summary>
        Protected Overrides Function GetSelectStatement(ByVal enteredValue As Object, ByVal parameterName As String, ByVal useLiteralValues As Boolean) As String
            Dim statement As New StringBuilder()
            Dim findViews As New List(Of FindView)
            Dim findViewNames As New StringCollection
            Dim findViewIDs As New StringCollection
            Dim findViewConnectionFieldNames As New StringCollection
            Dim currentReferenceIndex As Integer

            ' Get Findview names
            Dim lastTable As Table = myReferencesToMainTable(0).MasterTable
            For Each reference As ReferenceField In myReferencesToMainTable
                Dim linkedFindView As FindView
                Dim connectionFindView As FindView
                Dim connectionTable As Table
                ' The reference leads from the table reached so far down to its child. The child's
                ' find view is linked, and the reference column is in that same view.
                If reference.MasterTable Is lastTable Then
                    linkedFindView = reference.Parent.FindView
                    connectionFindView = linkedFindView
                    connectionTable = reference.Parent
                    lastTable = reference.Parent
                Else
                    ' The reference leads up to its master. The master's view is linked, but the
                    ' reference column is in the child's view.
                    linkedFindView = reference.MasterTable.FindView
                    connectionFindView = reference.Parent.FindView
                    connectionTable = reference.MasterTable
                    lastTable = reference.MasterTable
                End If
                findViewNames.Add(SqlServer.SqlScriptCreator.GetFindViewName(linkedFindView))
                findViews.Add(linkedFindView)
                ' The ID column is the primary key of the newly reached table, as shown in the
                ' linked view.
                findViewIDs.Add(linkedFindView.FindDisplayField(connectionTable.PrimaryKeyField).Name)
                ' Remark: a connectionViewField might not be in the findView (computed field for example)
                Dim connectionViewField As ViewField = connectionFindView.FindDisplayField(reference)
                ' Falls back to the filter fields of the view. If the reference is in neither
                ' list, the next line throws NullReferenceException.
                If connectionViewField Is Nothing Then connectionViewField = connectionFindView.FindFilterField(reference)
                findViewConnectionFieldNames.Add(connectionViewField.Name)
            Next

            ' Filter conditions are written against the find view of the last reference.
            currentReferenceIndex = myReferencesToMainTable.Length - 1

            ' Build Select From clauses
            lastTable = myReferencesToMainTable(0).MasterTable
            ' Example, main table M, down to T1 and up to T2: SELECT V1.FK1 FROM V1 INNER JOIN V2
            ' ON V2.ID2 = V1.FK2.
            statement.Append("SELECT ")
            statement.Append(findViewNames(0))
            statement.Append(".")
            statement.Append(findViewConnectionFieldNames(0))
            For i As Integer = 0 To myReferencesToMainTable.Length - 1
                Dim reference As ReferenceField = myReferencesToMainTable(i)
                If i = 0 Then
                    statement.Append(" FROM ")
                    statement.Append(findViewNames(0))
                    lastTable = reference.Parent
                Else
                    statement.Append(" INNER JOIN ")
                    statement.Append(findViewNames(i))
                    statement.Append(" ON ")
                    ' Determin if reqference points up or down
                    If lastTable Is reference.Parent Then
                        statement.Append(findViewNames(i))
                        statement.Append("."c)
                        statement.Append(findViewIDs(i))
                        statement.Append(" = ")
                        statement.Append(findViewNames(i - 1))
                        statement.Append("."c)
                        statement.Append(findViewConnectionFieldNames(i))
                        lastTable = reference.MasterTable
                    Else
                        statement.Append(findViewNames(i))
                        statement.Append("."c)
                        statement.Append(findViewConnectionFieldNames(i))
                        statement.Append(" = ")
                        statement.Append(findViewNames(i - 1))
                        statement.Append("."c)
                        statement.Append(findViewIDs(i - 1))
                        lastTable = reference.Parent
                    End If
                End If
            Next
            Dim whereClauseBuilder As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
            ' In ReferenceOnly mode there is no WHERE, so every row reachable by the joins counts.
            If Not myReferenceOnly Then
                statement.Append(" WHERE ")
                For Each filterField As Field In myFilterFields
                    Dim expressionBuilder As New StringBuilder
                    Dim usedValue As String
                    ' Literal values are formatted by the field itself; otherwise the parameter
                    ' name is placed in the SQL.
                    If useLiteralValues Then
                        usedValue = filterField.FormatValueForSqlServer(enteredValue)
                    Else
                        usedValue = parameterName
                    End If
                    expressionBuilder.Append(findViewNames(currentReferenceIndex))
                    expressionBuilder.Append("."c)
                    expressionBuilder.Append(findViews(currentReferenceIndex).FindDisplayField(filterField).Name)
                    expressionBuilder.Append(" "c)
                    ' StringLike only works for strings
                    expressionBuilder.Append(SqlServer.SqlScriptCreator.GetComparisonOperator(Me.myComparison))
                    expressionBuilder.Append(" "c)
                    ' With both flags set the value becomes (REPLACE(REPLACE(@p, N'*', N'%'),
                    ' N'?', N'_') + N'%'), so "ab*c?" matches like "ab%c_%".
                    If Me.myComparison = ComparisonType.StringLike Then
                        If myAppendWildcardInStringLikeCondition Then expressionBuilder.Append("("c)
                        If myTranslateToSqlWildcardsInStringLikeCondition Then expressionBuilder.Append("REPLACE(REPLACE(")
                        expressionBuilder.Append(usedValue)
                        If myTranslateToSqlWildcardsInStringLikeCondition Then expressionBuilder.Append(", N'*', N'%'), N'?', N'_')")
                        If myAppendWildcardInStringLikeCondition Then expressionBuilder.Append(" + N'%')")
                    Else
                        expressionBuilder.Append(usedValue)
                    End If
                    whereClauseBuilder.AddExpression(expressionBuilder.ToString)
                Next
            End If
            statement.Append(whereClauseBuilder.ToString)
            ' In ReferenceOnly mode an entered False produces an empty statement. True produces
            ' the join without a WHERE.
            If Me.myReferenceOnly AndAlso TypeOf enteredValue Is Boolean AndAlso Not CBool(enteredValue) Then
                Return String.Empty
            Else
                Return statement.ToString
            End If
        End Function

#End Region

    End Class


#End Region

#Region "RowHasChild"

    ''' <summary>
    ''' A Supplemental Criteria that searches for rows in foreign table,
    ''' which is referenced by a linear chain of references to the current
    ''' table, and which does not contain NULL in the ID Field of the
    ''' Search table.
    ''' Searches the direct reference points to the search table.
    ''' </summary>
    <Serializable()>
    Public Class RowHasChild
        Inherits RowIsReferenced

#Region "Creators"

        ''' <summary>
        ''' A Supplemental Search Criteria that searches in a row in foreign table,
        ''' which is referenced by a linear chain of references to the current
        ''' table.
        ''' </summary>
        ''' <param name="name">The unique name of the Criteria.</param>
        ''' <param name="referencesToMainTable">The references in reverse order (z.B. Main-FK1-T1-FK2-T2, then the reference to the FK1 the first, the reference to the FK2 the third parameter).</param>
        Public Sub New(ByVal name As String, ByVal ParamArray referencesToMainTable() As ReferenceField)
            ' The BooleanField has no Parent, so it passes the table check as an external field.
            ' ReferenceOnly is set afterwards, so that field never appears in a WHERE.
            MyBase.New(name, New BooleanField(name), referencesToMainTable)
            MyBase.ReferenceOnly = True
        End Sub


#End Region


    End Class

#End Region

#Region "IsLeafInHierarchyTable"

    ''' <summary>
    ''' A Supplemental Search Criteria that searches for leaves in a hierarchy table.
    ''' </summary>
    <Serializable()>
    Public Class IsLeafInHierarchyTable
        Inherits FindViewSupplementBase

#Region "Nested class for SelectionCriteria"

        ''' <summary>
        ''' Holds the values passed by the owning supplement; the entered value itself is not
        ''' stored.
        ''' </summary>
        <Serializable()>
        Private Class IsLeafInHierarchyTableCriteria
            Inherits SupplementalSearchCriteria

            Private ReadOnly myHierarchyParentField As ReferenceField
            Private ReadOnly myTrueFindsLeafs As Boolean

            ''' <summary>
            ''' Initializes an instance searching for leaves in a hierarchy table.
            ''' </summary>
            ''' <param name="owner">The supplement that creates this criterion.</param>
            ''' <param name="hierarchyParentField">The reference to the hierarchy's parent row. See Remarks.</param>
            ''' <param name="trueFindsLeafs">Specifies whether to find only leaves instead of non-leaves in the hierarchy.</param>
            ''' <param name="name">The unique name of this criterion.</param>
            ''' <remarks>
            ''' <paramref name="hierarchyParentField" /> must point to the hierarchy's
            ''' parent reference of the top row and its Parent and MasterTable properties
            ''' must both point to the same table, that is, as the whole hierarchy in
            ''' the whole hierarchy as a whole, it must be a cycle consisting of just one
            ''' reference. See also <see cref="ReferenceField.Cyclic" />.
            ''' </remarks>
            Public Sub New(owner As IsLeafInHierarchyTable, hierarchyParentField As ReferenceField, trueFindsLeafs As Boolean, name As String)

                MyBase.New(owner, name)

                Me.myHierarchyParentField = hierarchyParentField
                Me.myTrueFindsLeafs = trueFindsLeafs

            End Sub

            ''' <summary>
            ''' The style argument is ignored. Example result: SELECT ID AS ID FROM V AS T1 WHERE
            ''' NOT EXISTS(SELECT * FROM V AS T2 WHERE T2.ParentID = T1.ID). A row is a leaf when no
            ''' row names it as parent.
            ''' </summary>
            Public Overrides Function GetSelectStatement(style As SqlServer.SqlServerCriteriaStatementStyle) As String

                Return String.Format(CultureInfo.InvariantCulture, "SELECT {0} AS ID FROM {1} AS T1 WHERE {2}EXISTS(SELECT * FROM {1} AS T2 WHERE T2.{3} = T1.{0})", _
                                     Me.myHierarchyParentField.Parent.FindView.FindDisplayField(Me.myHierarchyParentField.Parent.PrimaryKeyField).Name, _
                                     SqlServer.SqlScriptCreator.GetFindViewName(Me.myHierarchyParentField.Parent.FindView), _
                                     IIf(Me.myTrueFindsLeafs, "NOT ", String.Empty), _
                                     Me.myHierarchyParentField.Parent.FindView.FindDisplayField(Me.myHierarchyParentField).Name)

            End Function
        End Class

#End Region

        Private ReadOnly myHierarchyParentField As ReferenceField
        Private ReadOnly myTrueFindsLeafs As Boolean

        ''' <summary>
        ''' Initializes an instance searching for leaves in a hierarchy table.
        ''' </summary>
        ''' <param name="hierarchyParentField">The reference to the hierarchy's parent row. See Remarks.</param>
        ''' <param name="trueFindsLeafs">Specifies whether to find only leaves instead of non-leaves in the hierarchy.</param>
        ''' <param name="name">The unique name of this criterion.</param>
        ''' <param name="friendlyName">The friendly name of the entry field to display in UIs.</param>
        ''' <remarks>
        ''' <paramref name="hierarchyParentField" /> must point be the parent reference
        ''' of the hierarchy (as a whole, it must be a cycle consisting of just one
        ''' reference. See also <see cref="ReferenceField.Cyclic" />.
        ''' </remarks>
        Public Sub New(hierarchyParentField As ReferenceField, defaultValue As Boolean, trueFindsLeafs As Boolean, name As String, friendlyName As String)

            ' The base constructor must come first in Visual Basic, so the checks below run after
            ' the entry field was created.
            MyBase.New(name, New BooleanField(name, defaultValue) With {.FriendlyName = friendlyName})

            If hierarchyParentField Is Nothing Then Throw New ArgumentNullException("hierarchyParentField")
            If hierarchyParentField.Parent Is Nothing Then Throw New ArgumentException("hierarchyParentField must belong to a table.", "hierarchyParentField")
            ' The reference must point back to its own table, because the statement joins that
            ' table's find view to itself.
            If hierarchyParentField.MasterTable IsNot hierarchyParentField.Parent Then Throw New ArgumentException("hierarchyParentField must refer its Parent table with his Master table.", "hierarchyParentField")
            If String.IsNullOrEmpty(friendlyName) Then Throw New ArgumentNullException("friendlyName")

            ' friendlyName is used both on the entry field and on the supplement.
            MyBase.FriendlyName = friendlyName
            Me.myHierarchyParentField = hierarchyParentField
            Me.myTrueFindsLeafs = trueFindsLeafs

        End Sub

        Public Overrides Function CreateCriteria(enteredValue As Object, parameterName As String) As SupplementalSearchCriteria

            If String.IsNullOrEmpty(parameterName) Then Throw New ArgumentNullException("parameterName")
            ' The parameter name becomes the name of the criterion and must start with @.
            If Not parameterName.StartsWith("@") Then Throw New ArgumentException("parameterName must start with an @ sign.", "parameterName")

            ' Only a boxed Boolean True creates a criterion; False, Nothing or the string "True"
            ' add no filter. trueFindsLeafs, not the entered value, decides between leaves and
            ' non-leaves.
            If True.Equals(enteredValue) Then
                Return New IsLeafInHierarchyTableCriteria(Me, Me.myHierarchyParentField, Me.myTrueFindsLeafs, parameterName)
            Else
                Return Nothing
            End If

        End Function

    End Class

#End Region

End Namespace
