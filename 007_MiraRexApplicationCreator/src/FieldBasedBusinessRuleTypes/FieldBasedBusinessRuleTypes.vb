' Business rules that react to a data row's field values: they stamp the user and time, apply a
' parent row's default to a field, set a value when a trigger value appears, copy values from
' tables up a reference chain, and reformat strings. Each constructor checks that the given fields
' belong to the tables the rule expects, and where needed builds its query once. Action (or
' ProcessString for the string rules) then reads args.Row, runs queries in args.Transaction and
' switches controls through args.Connector. Several rules write a field only when the new value
' differs from the current one.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.AdHocAnalysis
Imports System.Text
Imports MiraRex.Utilities

Namespace FieldBasedBusinessRuleTypes

''' <summary>
''' While the boolean field is True, the user-name field holds the current user and the date-time
''' field holds the current time; when it is not True, both are cleared if both allow nulls.
''' </summary>
Public Class BooleanFieldSetsAndClearsUserNameAndDateTime
    Inherits FieldBasedBusinessRuleBase

    Public Sub New(ByVal booleanField As BooleanField, ByVal userNameField As SystemUserNameField, ByVal dateTimeField As DateTimeField)
        ' The needed fields are passed in this order because Action reads them by position: index
        ' 0 is the user name and index 1 is the date-time.
        MyBase.New(booleanField, New Field() {userNameField, dateTimeField})
    End Sub

    Public Overrides Sub Action(ByVal args As ActionArgs)
        Dim neededUserNameField As Field
        Dim neededDateTimeField As DateTimeField

        Dim fields() As Field = System.Linq.Enumerable.ToArray(Me.NeededFields)
        neededUserNameField = fields(0)
        neededDateTimeField = CType(fields(1), DateTimeField)

        ' A DBNull or False value does not equal True, so both cases take the clearing branch.
        If (Me.FieldValue(args.Row, WatchedField).Equals(True)) Then
            Me.FieldValue(args.Row, neededUserNameField) = SystemUserNameField.GetCurrentUserName
            Me.FieldValue(args.Row, neededDateTimeField) = neededDateTimeField.TrimToUsage(DateTime.Now)
        Else
            ' Both fields are cleared together or not at all, so if either one is non-nullable,
            ' both keep their last stamp.
            If (neededUserNameField.IsNullable _
                        AndAlso neededDateTimeField.IsNullable) Then
                Me.FieldValue(args.Row, neededUserNameField) = DBNull.Value
                Me.FieldValue(args.Row, neededDateTimeField) = DBNull.Value
            End If
        End If
    End Sub

End Class

''' <summary>
''' Decides whether a field takes its value from the parent row's default field or is edited
''' individually, based on a boolean in the same row, and enables or disables the field's control to
''' match.
''' </summary>
Public Class IndividualizeReferencedFieldControlledByBooleanField
    Inherits FieldBasedBusinessRuleBase

    Public ReadOnly Property BooleanField() As BooleanField

    Public ReadOnly Property TrueMeansUseDefault() As Boolean

    Public ReadOnly Property IndividualizedField() As Field

    Public ReadOnly Property ParentDefaultField() As Field

    Public ReadOnly Property ReferenceToParent() As ReferenceField


    Public Sub New(ByVal booleanField As BooleanField, ByVal trueMeansUseDefault As Boolean, ByVal individualizedField As Field, ByVal referenceToParent As ReferenceField, ByVal parentDefaultField As Field)
        ' All three row-side fields go to the base class, so a change to any of them is a reason
        ' to run Action again.
        MyBase.New(New Field() {referenceToParent, booleanField, individualizedField})
        If booleanField Is Nothing Then Throw New System.ArgumentNullException("booleanField")
        If individualizedField Is Nothing Then Throw New System.ArgumentNullException("individualizedField")
        If Not booleanField.Parent Is individualizedField.Parent Then
            Throw New System.ArgumentException("booleanField and individualizedField must belong to the same table.")
        End If
        If referenceToParent Is Nothing Then Throw New System.ArgumentNullException("referenceToParent")
        If Not referenceToParent.Parent Is booleanField.Parent Then
            Throw New System.ArgumentException("referenceToParent and booleanField must belong to the same table.")
        End If
        If parentDefaultField Is Nothing Then Throw New System.ArgumentNullException("parentDefaultField")
        ' The parent default field must belong to the master table of the reference, because
        ' Action looks the parent row up by that table's primary key.
        If Not parentDefaultField.Parent Is referenceToParent.MasterTable Then
            Throw New System.ArgumentException("parentDefaultField must belong to the table referenced by referenceToParent.")
        End If
        ' The two fields must be of the same runtime type, so the parent's value can be stored in
        ' the individualized field without conversion.
        If Not parentDefaultField.GetType Is individualizedField.GetType Then
            Throw New System.ArgumentException("individualizedField and parentDefaultField must have compatible data types.")
        End If

        Me._BooleanField = booleanField
        Me._TrueMeansUseDefault = trueMeansUseDefault
        Me._IndividualizedField = individualizedField
        Me._ReferenceToParent = referenceToParent
        Me._ParentDefaultField = parentDefaultField
    End Sub

    Public Overrides Sub Action(ByVal args As ActionArgs)
        If args Is Nothing Then Throw New System.ArgumentNullException("args")

        ' When there is no parent reference, there is nothing to take a default from, so the
        ' control is only disabled.
        If Convert.IsDBNull(args.Row(Me.ReferenceToParent.Name)) Then
            args.Connector.EnableControl(Me.IndividualizedField, False)
            Exit Sub
        End If

        ' Example: with TrueMeansUseDefault = True and the boolean True, this gives True (use the
        ' default and lock the field); with the boolean False or DBNull it gives False.
        Dim disableIndividualizedField As Boolean = Me.TrueMeansUseDefault.Equals(Me.FieldValue(args.Row, Me.BooleanField))
        ' A null individualized field is also filled from the parent, but the control stays
        ' enabled when the boolean asks for an individual value.
        If disableIndividualizedField _
                    OrElse Me.IsNull(args.Row, Me.IndividualizedField) Then
            Dim parentDt As DataTable
            ' Only ParentDefaultField is requested for the row whose primary key equals the
            ' reference value, which is why the default is read from row 0, column 0.
            parentDt = Me.ReferenceToParent.MasterTable.FindRows(args.Transaction, Me.ReferenceToParent.MasterTable.PrimaryKeyField, Me.FieldValue(args.Row, Me.ReferenceToParent), 0, False, New Field() {Me.ParentDefaultField})

            Dim defaultValue As Object
            defaultValue = parentDt.Rows(0)(0)

            ' The value is assigned only when it differs, so an unchanged row is not written
            ' again.
            If Not Field.AreValuesEqual(Me.FieldValue(args.Row, Me.IndividualizedField), defaultValue) Then
                Me.FieldValue(args.Row, Me.IndividualizedField) = defaultValue
            End If
        End If
        args.Connector.EnableControl(Me.IndividualizedField, Not disableIndividualizedField)
    End Sub

End Class

''' <summary>
''' When the watched field holds one of the trigger values, the needed field is set to TargetValue.
''' </summary>
Public Class ValueSetsValue
    Inherits FieldBasedBusinessRuleBase

    ''' <summary>
    ''' Trigger values are compared with Field.AreValuesEqual. Neither constructor accepts Nothing
    ''' as a trigger value.
    ''' </summary>
    Private myTriggerValues As New List(Of Object)

    Public ReadOnly Property TargetValue() As Object

    Public Sub New(ByVal triggerField As Field, ByVal triggerValue As Object, ByVal targetField As Field, ByVal targetValue As Object)
        MyBase.New(triggerField, targetField)
        If triggerValue Is Nothing Then Throw New System.ArgumentNullException("triggerValue")
        If targetValue Is Nothing Then Throw New System.ArgumentNullException("targetValue")

        Me.myTriggerValues.Add(triggerValue)
        Me._TargetValue = targetValue
    End Sub

    ''' <summary>
    ''' Same as the single-value constructor, but any of several trigger values starts the rule; at
    ''' least one must be given.
    ''' </summary>
    Public Sub New(ByVal triggerField As Field, ByVal targetField As Field, ByVal targetValue As Object, ByVal ParamArray triggerValues() As Object)
        MyBase.New(triggerField, targetField)
        If targetValue Is Nothing Then Throw New System.ArgumentNullException("targetValue")
        If triggerValues Is Nothing _
                    OrElse triggerValues.Length = 0 Then Throw New System.ArgumentNullException("triggerValues")

        If System.Linq.Enumerable.Contains(triggerValues, Nothing) Then
            Throw New System.ArgumentException("triggerValues must not contain empty elements.")
        End If

        Me.myTriggerValues.AddRange(triggerValues)
        Me._TargetValue = targetValue
    End Sub

    Public Overrides Sub Action(ByVal args As ActionArgs)
        If args Is Nothing Then Throw New System.ArgumentNullException("args")

        ' The needed field is the target field passed to the base constructor.
        Dim neededField As Field = Me.NeededFields.ElementAtOrDefault(0)

        Dim watchedValue As Object
        watchedValue = args.Row(Me.WatchedField.Name)

        Dim triggerValue As Object
        ' The first trigger value equal to the watched value is taken; Nothing means that no
        ' trigger matched.
        triggerValue = Me.myTriggerValues.Where(Function(value) Field.AreValuesEqual(watchedValue, value)).FirstOrDefault
        ' Because the constructors reject Nothing, a result of Nothing here can only mean no
        ' match, never a matched Nothing trigger.
        If triggerValue IsNot Nothing Then
            If Not Field.AreValuesEqual(args.Row(neededField.Name), Me.TargetValue) Then
                args.Row(neededField.Name) = Me.TargetValue
            End If
        End If
    End Sub

End Class

''' <summary>
''' format a German tax identification number "Steuer-ID" into groups of three digits from the right, e.g. XX XXX XXX XXX
''' </summary>
Public Class FormatGermanSteuerId
    Inherits AlterStringBase

    Public Sub New(ByVal steuerIdField As StringField)
        MyBase.New(steuerIdField)
    End Sub

    ''' <summary>
    ''' A null or empty value is returned unchanged. Otherwise, non-digits are stripped and the
    ''' digits are grouped in threes from the right.
    ''' </summary>
    Protected Overrides Function ProcessString(ByVal currentValue As String) As String
        Dim result As StringBuilder
        Dim counter As Integer

        If Not String.IsNullOrEmpty(currentValue) Then
            'remove everything but digits from string
            result = New StringBuilder()
            For Each c As Char In currentValue
                If Char.IsDigit(c) Then
                    result.Append(c)
                End If
            Next
            currentValue = result.ToString

            ' Inserting at n only moves characters from n onward, so walking right to left keeps
            ' the lower indexes valid. Example: for "12345678901", spaces go in at 8, 5 and 2,
            ' giving "12 345 678 901".
            For n As Integer = currentValue.Length - 1 To 0 Step -1
                'insert after every third char (from the right) a blank
                counter += 1
                If counter = 3 Then
                    currentValue = currentValue.Insert(n, " ")
                    counter = 0
                End If
            Next
            ' When the digit count is a multiple of three, the last insert lands at index 0. For
            ' "123" that gives " 123", and Trim turns it back into "123".
            currentValue = currentValue.Trim
        End If

        Return currentValue
    End Function

End Class

''' <summary>
''' format IBAN banking field into nice xxxx xxxx xxxx xxxx
''' </summary>
Public Class FormatIbanBankingField
    Inherits AlterStringBase

    Public Sub New(ByVal ibanBankingField As StringField)
        MyBase.New(ibanBankingField)
        If ibanBankingField Is Nothing Then Throw New System.ArgumentNullException("ibanBankingField")
    End Sub

    ''' <summary>
    ''' Existing spaces are dropped, and a space is added before every fifth non-space character.
    ''' Example: "ABCD12 345678" becomes "ABCD 1234 5678".
    ''' </summary>
    Protected Overrides Function ProcessString(ByVal currentValue As String) As String
        Dim result As New StringBuilder()
        Dim counter As Integer
        'remove all spaces
        For i = 0 To currentValue.Length - 1
            If currentValue(i) <> " "c Then
                If counter = 4 Then
                    'insert space after 4 chars
                    result.Append(" "c)
                    counter = 0
                End If
                result.Append(currentValue(i))
                counter += 1
            End If
        Next
        Return result.ToString()
    End Function

End Class

''' <summary>
''' copies values from the first record of the hierarchy into columns of the current table
''' </summary>
Public Class CopyFieldsFromParentTableHierarchy
    Inherits FieldBasedBusinessRuleBase

    ''' <summary>
    ''' The query, filter field and filter condition are built once in NewInternal. Action sets the
    ''' condition's value again on each call, so one instance holds a single query state.
    ''' </summary>
    Private myQuery As QueryDefinition
    Private myFilterField As Field
    Private myFilterCondition As EqualsCondition
    Private myTargetFields As IList(Of Field)
    ''' <summary>
    ''' For each query column, in the order the source fields were marked for display, this list
    ''' holds that field's position in sourceFields and targetFields.
    ''' </summary>
    Private myColumnTargetIndexes As New List(Of Integer)

    ''' <summary>
    ''' Builds the query from the first reference's master table along the reference chain. The
    ''' first reference becomes the primary-key filter, each later reference adds a left-join node,
    ''' and each source field is marked on the node whose table owns it.
    ''' </summary>
    Private Sub NewInternal(ByVal references As IEnumerable(Of ReferenceField), ByVal sourceFields As IList(Of Field), ByVal targetFields As IList(Of Field))
        If references Is Nothing OrElse references.FirstOrDefault Is Nothing Then Throw New System.ArgumentNullException("references")
        If sourceFields Is Nothing OrElse sourceFields.FirstOrDefault Is Nothing Then Throw New System.ArgumentNullException("sourceFields")
        If targetFields Is Nothing OrElse targetFields.FirstOrDefault Is Nothing Then Throw New System.ArgumentNullException("targetFields")
        If sourceFields.Count <> targetFields.Count Then Throw New System.ArgumentException("sourceFields and targetFields must have the same count.")
        If sourceFields.Where(Function(f) f Is Nothing).Count > 0 Then Throw New System.ArgumentException("sourceField must not contain null elements.")
        If targetFields.Where(Function(f) f Is Nothing).Count > 0 Then Throw New System.ArgumentException("targetField must not contain null elements.")
        ' Every target field must share the parent table of targetFields(0), because the rule
        ' writes all of them into one row.
        If targetFields.Where(Function(f) f.Parent IsNot targetFields(0).Parent).FirstOrDefault IsNot Nothing Then
            Throw New System.ArgumentException("targetFields must all belong to the same table.")
        End If

        ' The removals below work on this copy, so the caller's list is left alone and
        ' sourceFields.IndexOf still returns the original positions.
        Dim origSourceFields As New List(Of Field)
        origSourceFields.AddRange(sourceFields)
        Me.myTargetFields = targetFields

        Me.myQuery = New QueryDefinition(references.First.MasterTable, False)
        Me.myQuery.AllowAllFields = True

        Dim node As TableNodeBase
        node = Me.myQuery.Root
        Dim newNode As ReferenceNodeBase
        For Each reference In references
            ' The first reference is a column of the target table. Its value filters the root
            ' table by primary key, and Action reads that column from the row.
            If myFilterCondition Is Nothing Then
                myFilterCondition = New EqualsCondition
                myFilterField = reference
                node.FieldInfos.Add(reference.MasterTable.PrimaryKeyField).Conditions.Add(myFilterCondition)
            Else
                ' Left joins keep the root row even when a deeper reference is empty, so the
                ' fields found so far can still be copied.
                newNode = node.Nodes.Add(reference)
                newNode.JoinType = ReferenceNodeJoinType.LeftJoin
                node = newNode
            End If

            'copy source fields that belong to the current table
            For index = origSourceFields.Count - 1 To 0 Step -1
                ' Walking backwards makes RemoveAt safe, so indexes within one table are recorded
                ' last-first. Example: A and B on the root table and C one level down give [1, 0,
                ' 2].
                If origSourceFields(index).Parent Is node.Table Then
                    node.EnsureFieldInfo(origSourceFields(index)).DisplayValue = True
                    Me.myColumnTargetIndexes.Add(sourceFields.IndexOf(origSourceFields(index)))
                    origSourceFields.RemoveAt(index)
                End If
            Next
        Next

        ' Any source field that no table on the path owns is rejected here, with the unmatched
        ' fields named in the message.
        If origSourceFields.Count > 0 Then
            Throw New System.ArgumentException("The following sourceFields could not be found in the referenced tables: " _
                                                        & String.Join(", ", origSourceFields.Select(Function(sourceField) sourceField.ToString)))
        End If
    End Sub

    ''' <summary>
    ''' Each target field is the field of targetTable that has the same name as its source field.
    ''' The second path search with different flags runs only when the first finds no path.
    ''' </summary>
    Public Sub New(ByVal targetTable As Table, ByVal farestSourceTable As Table, ByVal ParamArray sourceFields() As Field)
        Dim references() As ReferenceField
        references = targetTable.FindShortestPath(farestSourceTable, True, False)
        If references Is Nothing Then references = targetTable.FindShortestPath(farestSourceTable, True, True)
        Me.NewInternal(references, sourceFields, sourceFields.Select(Function(sourceField) targetTable.Fields(sourceField.Name)).ToList)
    End Sub

    ''' <summary>
    ''' The target table is taken from the first target field; the path is then searched as in the
    ''' other constructor.
    ''' </summary>
    Public Sub New(ByVal farestSourceTable As Table, ByVal sourceFields As IList(Of Field), ByVal targetFields As IList(Of Field))
        If targetFields Is Nothing OrElse targetFields.Count = 0 Then Throw New System.ArgumentNullException("targetFields")
        Dim targetTable As Table
        targetTable = targetFields(0).Parent
        Dim references() As ReferenceField
        references = targetTable.FindShortestPath(farestSourceTable, True, False)
        If references Is Nothing Then references = targetTable.FindShortestPath(farestSourceTable, True, True)
        Me.NewInternal(references, sourceFields, targetFields)
    End Sub

    ''' <summary>
    ''' Runs only while at least one target field is DBNull, and fills only those nulls, never
    ''' overwriting a value already present.
    ''' </summary>
    Public Overrides Sub Action(ByVal args As ActionArgs)
        If args Is Nothing Then Throw New System.ArgumentNullException("args")
        Dim doAction As Boolean

        For index = 0 To Me.myTargetFields.Count - 1
            If Convert.IsDBNull(args.Row(Me.myTargetFields(index).Name)) Then
                doAction = True
                Exit For
            End If
        Next
        If Not doAction Then Exit Sub

        'check whether the filter field has any value
        Dim filterValue As Object
        filterValue = args.Row(Me.myFilterField.Name)
        If Convert.IsDBNull(filterValue) Then Exit Sub
        ' The shared condition now filters the root table's primary key by this row's reference
        ' value.
        Me.myFilterCondition.Value = filterValue

        ' The array is indexed by target position. Each row read overwrites it, so the last row
        ' read supplies the values.
        Dim values(Me.myTargetFields.Count - 1) As Object
        doAction = False
        Using rd As IDataReader = Me.myQuery.ExecuteReader(args.Transaction)
            Do While rd.Read
                For index = 0 To Me.myTargetFields.Count - 1
                    ' Column index is stored at the position recorded for that column in
                    ' NewInternal. The mapping holds only if the reader's columns come in that
                    ' order.
                    values(Me.myColumnTargetIndexes(index)) = rd(index)
                Next
                doAction = True
            Loop
        End Using
        If Not doAction Then Exit Sub

        ' A DBNull read from the parents never replaces anything, and a target that already has a
        ' value is left as it is.
        For index = 0 To Me.myTargetFields.Count - 1
            If Not Convert.IsDBNull(values(index)) _
                        AndAlso Convert.IsDBNull(args.Row(Me.myTargetFields(index).Name)) Then
                args.Row(Me.myTargetFields(index).Name) = values(index)
            End If
        Next
    End Sub

End Class

''' <summary>
''' For a new row with an empty reference, sets the reference to the ID of the referenced row with
''' the lowest ID whose boolean field is True.
''' </summary>
Public Class BooleanFieldInReferencedTableDeterminesReferenceValueForNewRow
    Inherits FieldBasedBusinessRuleBase

    Private myQuery As New QueryDefinition

    Public ReadOnly Property ReferenceField As ReferenceField

    Public Sub New(ByVal referenceField As ReferenceField, ByVal booleanField As BooleanField)
        MyBase.New(referenceField)
        If referenceField Is Nothing Then Throw New System.ArgumentNullException("referenceField")
        If booleanField Is Nothing Then Throw New System.ArgumentNullException("booleanField")
        If Not referenceField.MasterTable Is booleanField.Parent Then
            Throw New System.ArgumentException("referenceField must refer the table containing booleanField.")
        End If

        Me._ReferenceField = referenceField

        ' The query runs on the boolean field's table and returns at most one row: the first
        ' matching row by ascending ID. That ID is column 0.
        Me.myQuery = New QueryDefinition(booleanField.Parent, False)
        Dim fields As FieldInfoCollection
        fields = Me.myQuery.Root.FieldInfos
        fields.Add("ID").SortDirection = FieldInfo.SortDirectionType.Ascending
        fields.Add(booleanField).Conditions.Add(New EqualsCondition(True))
        fields = Nothing

        Me.myQuery.TopClause = TopClauseStyle.TopNRows
        Me.myQuery.TopClauseNumber = 1
    End Sub

    Public Overrides Sub Action(ByVal args As ActionArgs)
        If args Is Nothing Then Throw New System.ArgumentNullException("args")

        ' The rule runs only for rows not yet added to a table (Detached) whose reference is still
        ' DBNull, so rows that already exist and references already chosen are never changed.
        If args.Row.RowState = DataRowState.Detached _
                    AndAlso Convert.IsDBNull(args.Row(Me.ReferenceField.Name)) Then

            Using rd As IDataReader = Me.myQuery.ExecuteReader(args.Transaction)
                Do While rd.Read
                    ' The column is read as a Guid; if no row has the boolean set, the reference
                    ' stays DBNull.
                    args.Row(Me.ReferenceField.Name) = rd.GetGuid(0)
                Loop
            End Using
        End If
    End Sub

End Class

''' <summary>
''' Mirrors a boolean field into an integer field of the same table: True gives 1, anything else
''' gives 0.
''' </summary>
Public Class BooleanFieldSetsNumericBooleanField
    Inherits FieldBasedBusinessRuleBase

    Public ReadOnly Property SourceBooleanField() As BooleanField
        Get
            Return Me._SourceBooleanField
        End Get
    End Property
    Private ReadOnly Property _SourceBooleanField() As BooleanField


    Public ReadOnly Property TargetIntegerField() As IntegerField
        Get
            Return Me._TargetIntegerField
        End Get
    End Property
    Private ReadOnly Property _TargetIntegerField() As IntegerField

    Public Sub New(ByVal sourceBooleanField As BooleanField, ByVal targetIntegerField As IntegerField)
        If sourceBooleanField Is Nothing Then Throw New System.ArgumentNullException("sourceBooleanField")
        If targetIntegerField Is Nothing Then Throw New System.ArgumentNullException("targetIntegerField")
        If sourceBooleanField.Parent Is Nothing Then Throw New System.ArgumentException("sourceBooleanField must belong to a table.", "sourceBooleanField")
        If sourceBooleanField.Parent IsNot targetIntegerField.Parent Then Throw New System.ArgumentException("sourceBooleanField and targetIntegerField must belong to the same table.")
        ' The integer field's range must contain both 0 and 1. Example: MinValue 1 or MaxValue 0
        ' is rejected.
        If targetIntegerField.MinValue > 0 OrElse targetIntegerField.MaxValue < 1 Then
            Throw New System.ArgumentException("targetIntegerField must allow 0 and 1", "targetIntegerField")
        End If

        Me._SourceBooleanField = sourceBooleanField
        Me._TargetIntegerField = targetIntegerField
    End Sub

    Public Overrides Sub Action(ByVal args As ActionArgs)
        If args Is Nothing Then Throw New System.ArgumentNullException("args")
        Dim newValue As Integer

        ' Only a stored True gives 1; False and DBNull both give 0.
        If True.Equals(args.Row(Me.SourceBooleanField.Name)) Then
            newValue = 1
        Else
            newValue = 0
        End If

        ' The target is written only when it differs, so a matching value is not assigned again.
        If Not Field.AreValuesEqual(newValue, args.Row(Me.TargetIntegerField.Name)) Then
            args.Row(Me.TargetIntegerField.Name) = newValue
        End If
    End Sub

End Class

''' <summary>
''' Format a phone number to look nicer, as long as the formatted number fits into the phone number field's MaxLength
''' </summary>
Public Class FormatPhoneNumber
    Inherits AlterStringBase

    Public Sub New(ByVal watchedField As StringField)
        MyBase.New(watchedField)
    End Sub

    ''' <summary>
    ''' The number is parsed and formatted through Utilities.PhoneNumber, but the input is kept
    ''' whenever the formatted text would not fit the field.
    ''' </summary>
    Protected Overrides Function ProcessString(ByVal currentValue As String) As String
        Dim number As Utilities.PhoneNumber
        Dim formatted As String
        number = Utilities.PhoneNumber.Parse(currentValue)
        formatted = number.FormattedNumber
        ' Example: with MaxLength 15, a 17-character formatted number is discarded and the value
        ' as typed is returned.
        If formatted.Length <= CType(Me.WatchedField, StringField).MaxLength Then
            Return formatted
        Else
            Return currentValue
        End If
    End Function

End Class

End Namespace
