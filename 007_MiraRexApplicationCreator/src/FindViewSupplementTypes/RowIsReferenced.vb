' Produces the SQL for a find-view filter over the master table of the first reference. The query
' selects that reference's column and joins find views along a chain of reference fields up to the
' table whose fields are compared with the entered value. The constructors give the base the main
' table and a clone of the filter field. NewInternal then checks the chain and records the filter
' fields and the comparison. GetSelectStatement retraces the chain, the StringLike properties
' shape the comparison, and ReferenceOnly drops the WHERE part, which RowHasChild relies on.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SqlServer
Imports MiraRex.ApplicationCreator.TableTypes
Imports MiraRex.Utilities.ArgumentValidation

Namespace FindViewSupplementTypes

    ''' <summary>
    ''' Represents a <see cref="FindViewSupplement"/> that filters by a <see cref="ReferenceField"/>.
    ''' </summary>
    Public Class RowIsReferenced
        Inherits RowIsInQueryBase

#Region " Constructor members "

        ''' <summary>
        ''' Validates the chain and the single filter field and stores both; the comparison was
        ''' already checked against the field type by the calling constructor where it can vary.
        ''' </summary>
        Private Sub NewInternal(ByVal filterField As Field, ByVal comparison As ComparisonType, ByVal ParamArray referencesToMainTable() As ReferenceField)

            If referencesToMainTable Is Nothing OrElse referencesToMainTable.Length = 0 OrElse referencesToMainTable(0) Is Nothing Then Throw New ArgumentNullException("referenceToMainTable")
            Me.myComparison = comparison

            ' The chain starts at the MasterTable of the first reference, and each reference must
            ' touch the table reached so far, from either side. For tables A, B and C, the
            ' references B→A then C→B walk A, B, C, and so do B→A then B→C. A reference that
            ' touches neither side throws.
            Dim baseTable As Table = referencesToMainTable(0).MasterTable
            For Each r As ReferenceField In referencesToMainTable
                If r Is Nothing Then Throw New ArgumentNullException("referencesToMainTable", "referencesToMainTable must not contain empty elements.")
                If r.MasterTable Is baseTable Then
                    baseTable = r.Parent
                ElseIf r.Parent Is baseTable Then
                    baseTable = r.MasterTable
                Else
                    Throw New ArgumentException("referencesToMainTable must contain a linear chain of references.", "referencesToMainTable")
                End If
            Next r
            If filterField Is Nothing Then Throw New ArgumentNullException("filterField")
            Dim lastReference As ReferenceField = referencesToMainTable(referencesToMainTable.Length - 1)
            Dim filterFieldIsTable As Boolean = (filterField.Parent Is Nothing)
            ' The filter field must belong to the Parent or the MasterTable of the last reference;
            ' a field with no Parent skips this check.
            If lastReference.Parent IsNot filterField.Parent AndAlso lastReference.MasterTable IsNot filterField.Parent AndAlso Not filterFieldIsTable Then Throw New ArgumentException("referenceToMainTable and filterfield must belong or point to the same table.")
            Me.myFilterFields.Add(filterField)
            Me.myReferencesToMainTable = referencesToMainTable

        End Sub

        ''' <summary>
        ''' Variant for several target fields. templateField only supplies the data type, compared
        ''' as DataType.ToString, and is never added itself. Every target must lie in the Parent
        ''' table of the last reference, and each one goes into myFilterFields.
        ''' </summary>
        Private Sub NewInternal(ByVal templateField As Field, ByVal comparison As ComparisonType, ByVal targetFields As IEnumerable(Of Field), ByVal ParamArray referencesToMainTable() As ReferenceField)

            If referencesToMainTable Is Nothing OrElse referencesToMainTable.Length = 0 Then Throw New ArgumentNullException("referenceToMainTable")
            Me.myComparison = comparison

            Dim baseTable As Table = referencesToMainTable(0).MasterTable
            For Each r As ReferenceField In referencesToMainTable
                If r Is Nothing Then Throw New ArgumentNullException("referencesToMainTable", "referencesToMainTable must not contain empty elements.")
                If r.MasterTable Is baseTable Then
                    baseTable = r.Parent
                ElseIf r.Parent Is baseTable Then
                    baseTable = r.MasterTable
                Else
                    Throw New ArgumentException("referencesToMainTable must contain a linear chain of references.", "referencesToMainTable")
                End If
            Next r
            If targetFields Is Nothing OrElse targetFields.FirstOrDefault Is Nothing Then Throw New ArgumentNullException("targetFields")
            Dim lastReference As ReferenceField = referencesToMainTable(referencesToMainTable.Length - 1)
            For Each targetField As Field In targetFields
                If targetField Is Nothing Then Throw New ArgumentException("targetFields must not contain Nothing.")
                If targetField.DataType.ToString <> templateField.DataType.ToString Then Throw New ArgumentException("targetFields must refer to same FieldType as templateField.")
                If targetField.Parent IsNot lastReference.Parent Then Throw New ArgumentException("targetFields must refer to same MasterTable.")
                Me.myFilterFields.Add(targetField)
            Next targetField
            Me.myReferencesToMainTable = referencesToMainTable

        End Sub

#End Region

        ''' <summary>
        ''' enteredValue is formatted as a literal only when useLiteralValues is set; otherwise
        ''' parameterName appears in its place.
        ''' </summary>
        Protected Overrides Function GetSelectStatement(ByVal enteredValue As Object, ByVal parameterName As String, ByVal useLiteralValues As Boolean) As String

            Dim sql As New System.Text.StringBuilder
            Dim referencedFvs As New List(Of FindView)
            Dim referencedFvNames As New Specialized.StringCollection
            Dim masterFieldNames As New Specialized.StringCollection
            Dim detailFieldNames As New Specialized.StringCollection

            ' First pass: for each reference i it records the find view of the table reached after
            ' i, that view's column for the reached table's primary key, and the column of
            ' reference i in its Parent's find view. A filter field is used when the view does not
            ' display that column.
            Dim compTable As Table = Me.myReferencesToMainTable(0).MasterTable
            For Each r As ReferenceField In Me.myReferencesToMainTable
                Dim masterFindView As FindView
                Dim detailFindView As FindView
                Dim detailTable As Table
                ' Walked from MasterTable to Parent, the reached table is the Parent and both
                ' views coincide; otherwise the walk goes backwards to the MasterTable.
                If r.MasterTable Is compTable Then
                    masterFindView = r.Parent.FindView
                    detailFindView = masterFindView
                    detailTable = r.Parent
                    compTable = r.Parent
                Else
                    masterFindView = r.MasterTable.FindView
                    detailFindView = r.Parent.FindView
                    detailTable = r.MasterTable
                    compTable = r.MasterTable
                End If
                referencedFvNames.Add(SqlScriptCreator.GetFindViewName(masterFindView))
                referencedFvs.Add(masterFindView)
                masterFieldNames.Add(masterFindView.FindDisplayField(detailTable.PrimaryKeyField).Name)
                Dim detailField As ViewField = detailFindView.FindDisplayField(r)
                If detailField Is Nothing Then detailField = detailFindView.FindFilterField(r)
                detailFieldNames.Add(detailField.Name)
            Next r
            Dim indexOfLastRef As Integer = Me.myReferencesToMainTable.Length - 1
            ' compTable is reset so the second pass retraces the same directions. The first
            ' reference always runs master to detail, so index 0 is its Parent's view, and the
            ' selected column holds the values pointing at main-table rows.
            compTable = Me.myReferencesToMainTable(0).MasterTable
            sql.Append("SELECT ")
            sql.Append(referencedFvNames(0))
            sql.Append(".")
            sql.Append(detailFieldNames(0))
            For i As Integer = 0 To Me.myReferencesToMainTable.Length - 1
                Dim r As ReferenceField = Me.myReferencesToMainTable(i)
                If i = 0 Then
                    sql.Append(" FROM ")
                    sql.Append(referencedFvNames(0))
                    compTable = r.Parent
                Else
                    sql.Append(" INNER JOIN ")
                    sql.Append(referencedFvNames(i))
                    sql.Append(" ON ")
                    ' The previous table holds reference i, so the new view's primary-key column
                    ' is matched to the reference column in the previous view. For references B→A
                    ' then B→C, this yields view_C.pk = view_B.refC.
                    If compTable Is r.Parent Then
                        sql.Append(referencedFvNames(i))
                        sql.Append("."c)
                        sql.Append(masterFieldNames(i))
                        sql.Append(" = ")
                        sql.Append(referencedFvNames(i - 1))
                        sql.Append("."c)
                        sql.Append(detailFieldNames(i))
                        compTable = r.MasterTable
                    Else
                        sql.Append(referencedFvNames(i))
                        sql.Append("."c)
                        sql.Append(detailFieldNames(i))
                        sql.Append(" = ")
                        sql.Append(referencedFvNames(i - 1))
                        sql.Append("."c)
                        sql.Append(masterFieldNames(i - 1))
                        compTable = r.Parent
                    End If
                End If
            Next i
            ' Each filter field adds one comparison against the last view, and the comparisons are
            ' joined with OR, so any matching target field suffices. Under ReferenceOnly, no
            ' expression is added.
            Dim condition As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
            If Not Me.myReferenceOnly Then
                sql.Append(" WHERE ")
                For Each filterField As Field In Me.myFilterFields
                    With New System.Text.StringBuilder
                        Dim value As String
                        If useLiteralValues Then
                            value = filterField.FormatValueForSqlServer(enteredValue)
                        Else
                            value = parameterName
                        End If
                        .Append(referencedFvNames(indexOfLastRef))
                        .Append("."c)
                        ' Requires the last find view to display each filter field.
                        .Append(referencedFvs(indexOfLastRef).FindDisplayField(filterField).Name)
                        .Append(" "c)
                        .Append(SqlScriptCreator.GetComparisonOperator(Me.myComparison))
                        .Append(" "c)
                        ' With both flags on and a parameter @p, the right side becomes
                        ' (REPLACE(REPLACE(@p, N'*', N'%'), N'?', N'_') + N'%'), mapping * and ?
                        ' to SQL wildcards and appending % for a prefix match. Each flag can be
                        ' turned off on its own.
                        If Me.myComparison = ComparisonType.StringLike Then
                            If Me.myAppendWildcardInStringLikeCondition Then .Append("(")
                            If Me.myTranslateToSqlWildcardsInStringLikeCondition Then
                                .Append("REPLACE(REPLACE(")
                            End If
                            .Append(value)
                            If Me.myTranslateToSqlWildcardsInStringLikeCondition Then
                                .Append(", N'*', N'%'), N'?', N'_')")
                            End If
                            If Me.myAppendWildcardInStringLikeCondition Then .Append(" + N'%')")
                        Else
                            .Append(value)
                        End If
                        condition.AddExpression(.ToString)
                    End With
                Next filterField
            End If
            sql.Append(condition.ToString())
            ' Under ReferenceOnly, an entered Boolean False yields an empty string instead of the
            ' query, while True returns the SELECT without WHERE.
            If Me.ReferenceOnly AndAlso TypeOf enteredValue Is Boolean AndAlso Not CBool(enteredValue) Then
                Return String.Empty
            Else
                Return sql.ToString
            End If

        End Function

#Region " Constructors "

        Public Sub New(ByVal name As String, ByVal filterField As Field, ByVal ParamArray referencesToMainTable() As ReferenceField)
            ' The main table is the MasterTable of the first reference, where NewInternal starts
            ' the chain; this overload always compares with Equals.
            MyBase.New(name, referencesToMainTable(0).MasterTable, filterField.Clone(True))

            NewInternal(filterField, ComparisonType.Equals, referencesToMainTable)
        End Sub

        Public Sub New(ByVal name As String, ByVal filterField As Field, ByVal comparison As ComparisonType, ByVal ParamArray referencesToMainTable() As ReferenceField)
            MyBase.New(name, referencesToMainTable(0).MasterTable, filterField.Clone(True))

            ' Equals and Unequals suit any field, StringLike needs a StringField, and any other
            ' comparison needs a RangeValidatingField.
            Select Case comparison
                Case ComparisonType.Equals, ComparisonType.Unequals
                    ' OK
                Case ComparisonType.StringLike
                    If Not TypeOf filterField Is StringField Then Throw New ArgumentException("ComparisonType.StringLike is only supported for StringFields.")
                Case Else
                    If TypeOf filterField IsNot RangeValidatingField Then Throw New ArgumentException("This comparison type is only supported for RangeValidatingFields.")
            End Select
            NewInternal(filterField, comparison, referencesToMainTable)
        End Sub

        Public Sub New(ByVal name As String, ByVal templateField As Field, ByVal comparison As ComparisonType, ByVal targetFields As IEnumerable(Of Field),
                       ByVal ParamArray referencesToMainTable() As ReferenceField)
            ' The base gets a clone of the first target field, while the checks below test
            ' templateField.
            MyBase.New(name, referencesToMainTable(0).MasterTable, targetFields.ElementAtOrDefault(0).Clone(True))

            Select Case comparison
                Case ComparisonType.Equals, ComparisonType.Unequals
                    ' OK
                Case ComparisonType.StringLike
                    If Not TypeOf templateField Is StringField Then Throw New ArgumentException("ComparisonType.StringLike is only supported for StringFields.")
                Case Else
                    If Not TypeOf templateField Is RangeValidatingField Then Throw New ArgumentException("This comparison type is only supported for RangeValidatingFields.")
            End Select
            NewInternal(templateField, comparison, targetFields, referencesToMainTable)
        End Sub

#End Region

        Private myFilterFields As New List(Of Field)
        Private myComparison As ComparisonType = ComparisonType.Equals
        ''' <summary>
        ''' The ordered chain starting at the main table; GetSelectStatement joins the views in this
        ''' order.
        ''' </summary>
        Private myReferencesToMainTable() As ReferenceField

#Region " StringLike-specific "
#Region " TranslateToSqlWildcardsInStringLikeCondition "

        ''' <summary>
        ''' Default True; read only for StringLike, where it maps * and ? to % and _.
        ''' </summary>
        Private myTranslateToSqlWildcardsInStringLikeCondition As Boolean = True

        Public Property TranslateToSqlWildcardsInStringLikeCondition() As Boolean
            Get
                Return Me.myTranslateToSqlWildcardsInStringLikeCondition
            End Get
            Set(ByVal Value As Boolean)
                Me.myTranslateToSqlWildcardsInStringLikeCondition = Value
            End Set
        End Property

#End Region
#Region " AppendWildcardInStringLikeCondition "

        ''' <summary>
        ''' Default True; read only for StringLike, where it appends % to the compared value.
        ''' </summary>
        Private myAppendWildcardInStringLikeCondition As Boolean = True

        Public Property AppendWildcardInStringLikeCondition() As Boolean
            Get
                Return Me.myAppendWildcardInStringLikeCondition
            End Get
            Set(ByVal Value As Boolean)
                Me.myAppendWildcardInStringLikeCondition = Value
            End Set
        End Property

#End Region
#End Region
#Region " ReferenceOnly "

        ''' <summary>
        ''' When True, GetSelectStatement writes no WHERE and returns an empty string for an entered
        ''' False.
        ''' </summary>
        Private myReferenceOnly As Boolean
        Protected Property ReferenceOnly() As Boolean
            Get
                Return Me.myReferenceOnly
            End Get
            Set(ByVal Value As Boolean)
                Me.myReferenceOnly = Value
            End Set
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Represents a <see cref="FindViewSupplement"/> that filters rows by whether they are referenced by child rows.
    ''' </summary>
    Public Class RowHasChild
        Inherits RowIsReferenced

        ''' <summary>
        ''' The new BooleanField only fills the filter-field argument that the base constructors
        ''' require; once ReferenceOnly is set below, GetSelectStatement never compares against it.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal ParamArray referencesToMainTable() As ReferenceField)
            MyBase.New(name, New FieldTypes.BooleanField(name), referencesToMainTable)

            Me.ReferenceOnly = True
        End Sub

    End Class

End Namespace
