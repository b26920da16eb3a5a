' Holds the FieldInfo entries of one table node and looks them up by Field reference, field name
' or alias. Add accepts only fields reachable from the node's table: its own fields, supplemental
' view result fields, FindView supplement templates or dynamic supplement fields.
' SortInDefinedOrder puts entries in the table's field order; BuildCommandText and
' AppendOutputFields call it first, so WHERE and HAVING text and output columns follow that order.
' Condition text is gathered into local where, having and OR builders before it is passed to the
' context's builders.
Imports System.Diagnostics.CodeAnalysis
Imports System.Text
Imports System.Xml.Serialization
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.Utilities
Imports MiraRex.Utilities.Collections

Namespace AdHocAnalysis

Public Class FieldInfoCollection
    Inherits ParentedItemsCollection(Of TableNodeBase, Field, FieldInfo)

    Public Sub New(ByVal checkChanges As Boolean, ByVal parent As TableNodeBase)
        MyBase.New(checkChanges, parent)
    End Sub

    ''' <summary>
    ''' Linear search by reference identity. Returns Nothing when no entry wraps this exact Field
    ''' instance.
    ''' </summary>
    <SuppressMessage("Microsoft.Design", "CA1043:UseIntegralOrStringArgumentForIndexers")> _
    Default Public Overloads ReadOnly Property Item(ByVal field As Field) As FieldInfo
        Get
            For Each fieldInfo As FieldInfo In Me
                If fieldInfo.Field Is field Then Return fieldInfo
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns the first entry whose field has this name, or Nothing.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal fieldName As String) As FieldInfo
        Get
            For Each FieldInfo As FieldInfo In Me
                If FieldInfo.Field.Name = fieldName Then Return FieldInfo
            Next
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property ItemByAliasName(ByVal aliasName As String) As FieldInfo
        Get
            For Each FieldInfo As FieldInfo In Me
                If FieldInfo.AliasName = aliasName Then Return FieldInfo
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' With no join builder, each entry's relation chooses the builders: UseTableOperator entries
    ''' use the table-operator builders, OrWithOtherOrs entries use the OR builders, and any other
    ''' value adds nothing. With a join builder, every entry's WHERE part goes there and HAVING
    ''' parts go to the local having builder. For A as UseTableOperator and B, C as OrWithOtherOrs,
    ''' the B-or-C text joins A's in whereBuilder as a single expression.
    ''' </summary>
    Public Sub BuildCommandText(
            context As CommandBuilderContext,
            tableNodeOperator As ConditionBuilder.ConnectingOperator,
            joinConditionBuilder As ConditionBuilder)
        SortInDefinedOrder()

        Dim whereBuilder As New ConditionBuilder(tableNodeOperator)
        Dim havingBuilder As New ConditionBuilder(tableNodeOperator)
        Dim orWhereSubBuilder As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
        Dim orHavingSubBuilder As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
        For Each fieldInfo As FieldInfo In Me
            If joinConditionBuilder Is Nothing Then
                Select Case fieldInfo.ConditionRelation
                    Case FieldInfo.ConditionRelationType.UseTableOperator
                        fieldInfo.BuildCommandText(context, whereBuilder, havingBuilder)
                    Case FieldInfo.ConditionRelationType.OrWithOtherOrs
                        fieldInfo.BuildCommandText(context, orWhereSubBuilder, orHavingSubBuilder)
                End Select
            Else
                fieldInfo.BuildCommandText(context, joinConditionBuilder, havingBuilder)
            End If
        Next fieldInfo
        If orWhereSubBuilder.HasCondition Then
            If joinConditionBuilder Is Nothing Then
                whereBuilder.AddExpression(orWhereSubBuilder.ToString())
            Else
                joinConditionBuilder.AddExpression(orWhereSubBuilder.ToString())
            End If
        End If
        ' The node's combined WHERE and HAVING text enters the shared context as one expression
        ' each.
        context.WhereBuilder.AddExpression(whereBuilder.ToString())
        context.HavingBuilder.AddExpression(havingBuilder.ToString())
    End Sub

    ''' <summary>
    ''' Checks each source in turn: table fields, supplemental view result fields, FindView
    ''' supplement templates (by reference) and dynamic supplement fields. The first match adds a
    ''' new FieldInfo; if none matches, it throws ArgumentException.
    ''' </summary>
    Public Overloads Function Add(ByVal field As Field) As FieldInfo
        If Parent.Table.Fields.Contains(field) Then
            Return Add(New FieldInfo(field))
        Else
            ' Make sure field is member of field to grant the ability to
            ' use a FieldInfo to filter in supplemental field views.
            For Each fieldView As SupplementFieldView In Parent.Table.SupplementFieldViews
                If fieldView.ResultFields.Contains(field) Then Return Add(New FieldInfo(field))
            Next fieldView

            ' Make sure field is FindViewSupplement template to grand the
            ' ability to use a FieldInfo to filter based on a
            ' FindViewSupplement.
            If Not Parent.Table.FindView Is Nothing Then
                For Each supp As FindViewSupplementBase In Parent.Table.FindView.Supplements
                    If supp.Template Is field Then Return Add(New FieldInfo(field))
                Next supp
            End If

            ' Make sure field is DynamicFieldSupplement template to grand the
            ' ability to use a FieldInfo to filter based on a
            ' DynamicFieldSupplement template.
            For Each dynamicSupp As DynamicFieldSupplementBase In Parent.Table.DynamicFieldSupplements
                If dynamicSupp.GetDynamicFields().Contains(field) Then Return Add(New FieldInfo(field))
            Next dynamicSupp

            Throw New ArgumentException("The field to add must be a member of the table or of the table's supplemental field view fields or of the table's FindViewSupplements templates.", "field")
        End If
    End Function

    ''' <summary>
    ''' Resolves the name in this order: table field, supplemental view result field, then FindView
    ''' supplement name mapped to its Template. Dynamic supplements are not searched by name. The
    ''' Field overload checks the result again.
    ''' </summary>
    Public Overloads Function Add(ByVal fieldName As String) As FieldInfo
        Dim field As Field = Parent.Table.Fields(fieldName)
        If field Is Nothing Then
            ' Make sure field is member of field to grant the ability to
            ' use a FieldInfo to filter in supplemental field views.
            For Each fieldView As SupplementFieldView In Parent.Table.SupplementFieldViews
                field = fieldView.ResultFields(fieldName)
                If Not field Is Nothing Then Return Add(field)
            Next fieldView

            If Not Parent.Table.FindView Is Nothing Then
                For Each supp As FindViewSupplementBase In Parent.Table.FindView.Supplements
                    ' Make sure field is FindViewSupplement to grand the
                    ' ability to use a FieldInfo to filter based on a
                    ' FindViewSupplement.
                    If supp.Name = fieldName Then Return Add(supp.Template)
                Next supp
            End If

            Throw New ArgumentException("The field name to add must be a member of the table or of the table's supplemental field view fields or one of the table's FindViewSupplement names.", "fieldName")
        Else
            Return Add(field)
        End If
    End Function

    ''' <summary>
    ''' The index advances only when an entry is kept, because RemoveAt shifts the next entry into
    ''' position i. Each entry first prunes its own items, and is then dropped if it is no longer
    ''' used.
    ''' </summary>
    Public Sub RemoveUnusedItems()
        Dim i As Integer = 0
        While i < Count
            Me(i).RemoveUnusedItems()
            If Me(i).IsUsed Then
                i += 1
            Else
                RemoveAt(i)
            End If
        End While
    End Sub

    ''' <summary>
    ''' Only entries with DisplayValue set are appended, in table field order.
    ''' </summary>
    Public Sub AppendOutputFields(ByVal fields As OutputFieldCollection)
        If fields Is Nothing Then Throw New ArgumentNullException("fields")
        SortInDefinedOrder()

        For Each FieldInfo As FieldInfo In Me
            If FieldInfo.DisplayValue Then fields.Add(FieldInfo)
        Next FieldInfo
    End Sub

    ''' <summary>
    ''' Walks the table's fields in order and moves each matching entry to the next front slot.
    ''' Entries for fields outside the table keep their relative order at the end. Example: table
    ''' [X,Y,Z] and entries [Z,S,X] with supplement S: X moves from 2 to 0, giving [X,Z,S]; Y is
    ''' absent; Z is already at 1.
    ''' </summary>
    Public Sub SortInDefinedOrder()
        If Parent Is Nothing Then Throw New InvalidOperationException("Fields cannot be sorted while the Parent property is not set.")

        Dim currIndex As Integer = 0
        For Each fld As Field In Parent.Table.Fields
            Dim FieldInfo As FieldInfo = Me(fld)
            If Not FieldInfo Is Nothing Then
                ' currIndex never exceeds the count of entries already placed, so this index is
                ' always in range.
                If Me(currIndex) IsNot FieldInfo Then
                    MoveBefore(IndexOf(FieldInfo), currIndex)
                End If
                currIndex += 1
            End If
        Next fld
    End Sub

    ''' <summary>
    ''' The supplement name, FindView, supplement and StringField template are all checked even when
    ''' the search text is empty; empty text then adds nothing. Words are split on spaces, trimmed,
    ''' underscores become spaces, empties dropped and duplicates removed. Example: "foo  bar_baz
    ''' foo" yields "foo" and "bar baz", or "*foo" and "*bar baz" with middle search.
    ''' </summary>
    Public Sub AddTextSearchConditionsForMultipleWords(ByVal findViewSupplementName As String, ByVal searchText As String, ByVal useMiddleSearch As Boolean)
        ' An empty name also raises ArgumentNullException here.
        If String.IsNullOrEmpty(findViewSupplementName) Then Throw New ArgumentNullException("findViewSupplementName")

        Dim findView As FindView = Parent.Table.FindView
        If findView Is Nothing Then Throw New ArgumentException("This table has no FindView.")

        Dim supplement As FindViewSupplementBase = findView.Supplements(findViewSupplementName)
        If supplement Is Nothing Then Throw New ArgumentException("FindViewSupplement '" & findViewSupplementName & "' does not exist for table " & Parent.Table.Name & ".")
        If Not TypeOf supplement.Template Is StringField Then Throw New ArgumentException("FindViewSupplement '" & findViewSupplementName & "' does not have a StringField as its Template.")

        If Not String.IsNullOrEmpty(searchText) Then
            Dim conditions As ConditionBaseCollection = Add(findViewSupplementName).Conditions
            conditions.AddRange( _
                    (From word As String In searchText.Split(" "c) _
                    Let trimmedWord As String = word.Trim().Replace("_"c, " "c) _
                    Where trimmedWord.Length > 0 _
                    Select trimmedWord).Distinct().Select(
                        Function(trimmedWord As String) _
                            New FindViewSupplementCondition(IIf(useMiddleSearch, "*" & trimmedWord, trimmedWord))))
        End If
    End Sub

    ''' <summary>
    ''' Writes a "With .FieldInfos" block holding each entry's code only when there are entries;
    ''' otherwise it returns an empty string.
    ''' </summary>
    Public Function GetVBCodeQueryDefinition() As String
        Dim vbCode As New StringBuilder()
        If Not (Me.Items Is Nothing OrElse Me.Items.Count = 0) Then
            vbCode.Append("With .FieldInfos" & Environment.NewLine)
            For Each field As FieldInfo In Me.Items
                vbCode.Append(field.GetVBCodeQueryDefinition())
            Next field
            vbCode.Append("End With" & Environment.NewLine)
        End If
        Return vbCode.ToString()
    End Function
End Class

End Namespace
