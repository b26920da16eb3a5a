' Defines row validators that check one table row at a time. Each one decides whether a value must
' be filled in, left empty or kept consistent, depending on another value. When a rule is broken,
' CheckRow reports a German message and a focus field through CheckRowArgs, and several validators
' also add an equivalent SQL Server condition to a ConditionBuilder. Constructors check that every
' field belongs to the table it must come from and keep the fields in private state, so a rule is
' fixed once built. Rules that look into another table either read the referenced row from
' args.RowCache or run a prebuilt QueryDefinition inside args.Transaction.
Imports MiraRex.ApplicationCreator.AdHocAnalysis
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.Utilities.Collections


Namespace RowValidatorTypes


#Region "System"


''' <summary>
''' Runs the inherited not-null check only when the row's reference points to a row whose boolean
''' field has the chosen value, or, when the reference is empty, only if nullMeansCheck is True.
''' </summary>
Public Class FieldsNotNullDependingOnBooleanFieldInReferencedTableRowValidator
  Inherits FieldsNotNullRowValidator


  ''' <summary>
  ''' The watched table is taken from firstField, while the base class receives the check type and
  ''' the fields unchanged.
  ''' </summary>
  Public Sub New(action As RowValidatorAction, firstField As Field, secondField As Field, _
   check As CheckType, referencingField As ReferenceField, nullMeansCheck As Boolean, _
   booleanFieldInReferencedTable As BooleanField, trueMeansCheck As Boolean)
    MyBase.New(action, check, firstField, secondField)
    NewInternal(firstField.Parent, referencingField, nullMeansCheck, _
     booleanFieldInReferencedTable, trueMeansCheck)
  End Sub


  Public Sub New(action As RowValidatorAction, fields() As Field, check As CheckType, _
    referencingField As ReferenceField, nullMeansCheck As Boolean, _
    booleanFieldInReferencedTable As BooleanField, trueMeansCheck As Boolean)
    MyBase.New(action, check, fields)
    NewInternal(fields(0).Parent, referencingField, nullMeansCheck, _
     booleanFieldInReferencedTable, trueMeansCheck)
  End Sub


  ''' <summary>
  ''' Looks the boolean field up by name in the table referencingField points to; a field of another
  ''' type makes DirectCast throw InvalidCastException, and a lookup result of Nothing reaches
  ''' NewInternal and throws ArgumentNullException there.
  ''' </summary>
  Public Sub New(action As RowValidatorAction, firstField As Field, secondField As Field, _
   check As CheckType, referencingField As ReferenceField, nullMeansCheck As Boolean, _
   booleanFieldNameInReferencedTable As String, trueMeansCheck As Boolean)
    MyBase.New(action, check, firstField, secondField)
    NewInternal(firstField.Parent, referencingField, nullMeansCheck, _
     DirectCast(referencingField.MasterTable.Fields(booleanFieldNameInReferencedTable), _
     BooleanField), trueMeansCheck)
  End Sub


  Public Sub New(action As RowValidatorAction, fields() As Field, check As CheckType, _
    referencingField As ReferenceField, nullMeansCheck As Boolean, _
    booleanFieldNameInReferencedTable As String, trueMeansCheck As Boolean)
    MyBase.New(action, check, fields)
    NewInternal(fields(0).Parent, referencingField, nullMeansCheck, _
     DirectCast(referencingField.MasterTable.Fields(booleanFieldNameInReferencedTable), _
     BooleanField), trueMeansCheck)
  End Sub


  ''' <summary>
  ''' Enforces that referencingField lives in the watched table and the boolean field in the table
  ''' it references, so CheckRow can read the foreign key from the checked row and find the flag in
  ''' the row it points to.
  ''' </summary>
  Private Sub NewInternal(watchedTable As Table, referencingField As ReferenceField, _
   nullMeansCheck As Boolean, booleanFieldInReferencedTable As BooleanField, _
   trueMeansCheck As Boolean)
    If watchedTable Is Nothing Then Throw New ArgumentNullException("watchedTable")
    If referencingField Is Nothing Then Throw New ArgumentNullException("referencingField")
    If referencingField.Parent IsNot watchedTable Then Throw New ArgumentException( _
     "referencingField must belong to the watched table.", "referencingField")
    If booleanFieldInReferencedTable Is Nothing Then _
     Throw New ArgumentNullException("booleanFieldInReferencedTable")
    If referencingField.MasterTable IsNot booleanFieldInReferencedTable.Parent Then _
     Throw New ArgumentException("booleanFieldInReferencedTable must belong to the " & _
     "table referenced by referencingField")

    myReferencingField = referencingField
    myBooleanFieldInReferencedTable = booleanFieldInReferencedTable
    myNullMeansCheck = nullMeansCheck
    myTrueMeansCheck = trueMeansCheck
  End Sub


  ''' <summary>
  ''' Example: with trueMeansCheck False and the referenced row's flag False, doCheck becomes True
  ''' and the base not-null check runs; with the flag True the row passes without any check.
  ''' </summary>
  Public Overrides Sub CheckRow(args As CheckRowArgs)
    Dim referencedRowId As Object = args.Row(myReferencingField.Name)

    Dim doCheck As Boolean
    If Convert.IsDBNull(referencedRowId) Then
      doCheck = myNullMeansCheck
    Else
      ' The foreign key is cast to Guid, so the referencing column must hold Guid values; the
      ' referenced row comes from args.RowCache, not from a database query.
      Dim referencedRow As DataRow = args.RowCache.GetRow( _
       myBooleanFieldInReferencedTable.Parent, DirectCast(referencedRowId, Guid))

      doCheck = DirectCast(referencedRow(myBooleanFieldInReferencedTable.Name), Boolean) = _
       myTrueMeansCheck
    End If

    If doCheck Then MyBase.CheckRow(args)
  End Sub


  ''' <summary>
  ''' Contributes no expression to the builder, so this rule is enforced only by CheckRow.
  ''' </summary>
  Public Overrides Sub AddSqlServerCheckExpression( _
    conditionBuilder As ConditionBuilder)
    ' To handle this, we would need a (nested) sub-select that selects in the referenced
    ' table based on the current row's foreign key...and we'd need to negate all the 
    ' relevant fields in this IsNull check, as in "MustBeNull OR TriggeringField = not trigg. value"
  End Sub


  Private myReferencingField As ReferenceField
  Private myBooleanFieldInReferencedTable As BooleanField
  ''' <summary>
  ''' myNullMeansCheck decides doCheck when the foreign key is DBNull; myTrueMeansCheck is the flag
  ''' value that triggers the base check.
  ''' </summary>
  Private myNullMeansCheck As Boolean
  Private myTrueMeansCheck As Boolean
End Class


Partial Public Class FieldIsNullDependingOnBooleanFieldInReferencedTableRowValidator
  Inherits RowValidatorBase


  ''' <summary>
  ''' Uses referencingField as the first hop away from fieldToCheck's table; the overload without it
  ''' searches the whole path from fieldToCheck's table to booleanField's table.
  ''' </summary>
  Public Sub New(action As RowValidatorAction, fieldToCheck As Field, _
   booleanField As BooleanField, check As CheckType, referencingField As ReferenceField)
    MyBase.New(action)
    NewInternal(fieldToCheck, booleanField, check, referencingField)
  End Sub


  Public Sub New(action As RowValidatorAction, fieldToCheck As Field, _
   booleanField As BooleanField, check As CheckType)
    MyBase.New(action)
    NewInternal(fieldToCheck, booleanField, check, Nothing)
  End Sub


  ''' <summary>
  ''' Builds myQuery once. Its root is the first table reached through a reference, filtered by an
  ''' EqualsCondition on ID whose value CheckRow sets for each row. Further hops become left-joined
  ''' nodes, and booleanField is the displayed value on the last node.
  ''' </summary>
  Private Sub NewInternal(fieldToCheck As Field, booleanField As BooleanField, _
   check As CheckType, referencingField As ReferenceField)
    If fieldToCheck Is Nothing Then Throw New ArgumentNullException("fieldToCheck")
    If booleanField Is Nothing Then Throw New ArgumentNullException("booleanField")
    If referencingField IsNot Nothing AndAlso fieldToCheck.Parent IsNot _
     referencingField.Parent Then Throw New ArgumentException( _
     "field and referencingField must belong to the same table.", "referencingField")

    myFieldToCheck = fieldToCheck
    myBooleanField = booleanField
    myCheck = check

    ' parent is the table the path search starts from; parentNode is the query node that the next
    ' hop hangs under, and it stays Nothing until a query exists.
    Dim parent As Table
    Dim parentNode As TableNodeBase
    If referencingField Is Nothing Then
      parent = fieldToCheck.Parent
      parentNode = Nothing
    Else
      parent = referencingField.MasterTable

      myQuery = New QueryDefinition(referencingField.MasterTable, False)
      myCondition = New EqualsCondition
      myQuery.Root.FieldInfos.Add("ID").Conditions.Add(myCondition)
      parentNode = myQuery.Root

      myReferencingField = referencingField
    End If

    ' A path search is needed unless the given reference already points straight at booleanField's
    ' table; in that case the boolean field goes onto the query root.
    If referencingField Is Nothing OrElse referencingField.MasterTable IsNot _
     booleanField.Parent Then

      Dim referenceFields() As ReferenceField = parent.FindShortestPath( _
       booleanField.Parent, True, False)

      ' If the first search returns Nothing, it is retried with its last flag set to True.
      If referenceFields Is Nothing Then referenceFields = parent.FindShortestPath( _
       booleanField.Parent, True, True)

      ' Example: fieldToCheck in table A, no referencingField, path A to B to C. The first
      ' reference field becomes myReferencingField and roots the query at B, filtered by ID. The
      ' second adds a left join to C, under which the boolean field is displayed.
      For Each referenceField As ReferenceField In referenceFields
        If myReferencingField Is Nothing Then myReferencingField = referenceField

        If parentNode Is Nothing Then
          myQuery = New QueryDefinition(referenceField.MasterTable, False)
          myCondition = New EqualsCondition
          myQuery.Root.FieldInfos.Add("ID").Conditions.Add(myCondition)
          parentNode = myQuery.Root
        Else
          Dim r As ReferenceNodeBase = parentNode.Nodes.Add(referenceField.MasterTable)
          r.JoinType = ReferenceNodeJoinType.LeftJoin
          parentNode = r
        End If
      Next
    End If

    ' CheckRow takes column 0 of the first result row as this boolean's value.
    parentNode.FieldInfos.Add(booleanField).DisplayValue = True
  End Sub


  ''' <summary>
  ''' No error is raised when the foreign key is DBNull, when the query returns no row, or when the
  ''' boolean read from it is DBNull.
  ''' </summary>
  Public Overrides Sub CheckRow(args As CheckRowArgs)
    Dim referencedRowId As Object = Me(args, myReferencingField)
    If Convert.IsDBNull(referencedRowId) Then Exit Sub

    Dim isNull As Boolean = Convert.IsDBNull(Me(args, myFieldToCheck))
    ' The query object is shared by all calls; each call overwrites the ID filter with this row's
    ' foreign key and then executes it in the row's transaction.
    myCondition.Value = referencedRowId

    Using reader As IDataReader = myQuery.ExecuteReader(args.Transaction)
      If reader.Read Then
        Dim referencedRowBoolValue As Object = reader(0)

        If Not Convert.IsDBNull(referencedRowBoolValue) Then

          Dim b As Boolean = DirectCast(referencedRowBoolValue, Boolean)
          Dim err As Boolean = False

          ' Example for TrueEquivalentNotNull: b True with an empty field gives Not (True =
          ' False), an error; b False with an empty field gives Not (False = False), no error.
          Select Case myCheck
            Case CheckType.FalseDemandsNotNull
              err = Not b And isNull
            Case CheckType.FalseDemandsNull
              err = Not b And Not isNull
            Case CheckType.TrueDemandsNotNull
              err = b And isNull
            Case CheckType.TrueDemandsNull
              err = b And Not isNull
            Case CheckType.TrueEquivalentNotNull
              err = Not (b = Not isNull)
            Case CheckType.TrueEquivalentNull
              err = Not (b = isNull)
          End Select

          ' The verb is "muss" for Abort and "sollte" for Warn. The wording asks to fill in an
          ' empty field and to clear a filled one, and it states whether the flag is on or off.
          If err Then
            Dim verbStem As String = String.Empty
            Select Case Action
              Case RowValidatorAction.Abort : verbStem = "muss"
              Case RowValidatorAction.Warn : verbStem = "sollte"
            End Select

            Dim mustBe As String
            If isNull Then
              mustBe = "ausgefüllt werden"
            Else
              mustBe = "frei bleiben"
            End If

            Dim enabledDisabled As String
            If b Then
              enabledDisabled = "eingeschaltet"
            Else
              enabledDisabled = "ausgeschaltet"
            End If

            args.ErrorMessage = String.Format("Das Feld '{0}' {1} {2}, da das Feld " & _
             "'{3}' der Datei '{4}' laut dem im Feld '{5}' gewählten Datensatz {6} ist.", _
             myFieldToCheck.FriendlyName, verbStem, mustBe, myBooleanField.FriendlyName, _
             myBooleanField.Parent.FriendlyName, myReferencingField.FriendlyName, _
             enabledDisabled)

            args.FocusField = myFieldToCheck
          End If
        End If
      End If
    End Using
  End Sub


  Public Overrides Sub AddSqlServerCheckExpression( _
   conditionBuilder As ConditionBuilder)
    ' Not implemeted now because it would be quite difficult.
  End Sub


#Region "Private State"


  Private myFieldToCheck As Field
  Private myBooleanField As BooleanField
  Private myCheck As CheckType
  Private myReferencingField As ReferenceField
  ''' <summary>
  ''' Created in NewInternal and reused by every CheckRow call; only the condition's value changes
  ''' between calls.
  ''' </summary>
  Private myQuery As QueryDefinition
  Private myCondition As EqualsCondition


#End Region


#Region "Methods For Unit Tests"


  ''' <summary>
  ''' Returns the SQL of the query built in NewInternal, so tests can inspect the chosen join path.
  ''' </summary>
  Public Function GetQuerySqlForUnitTests() As String
    Return myQuery.GetSqlStatement(SqlStatementStyles.None)
  End Function


  Public ReadOnly Property ReferencingFieldForUnitTests() As ReferenceField
    Get
      Return myReferencingField
    End Get
  End Property


#End Region


End Class


#End Region


#Region "Source Field"


Partial Public Class FieldNotNullDependingOnEnumerationFieldValueRowValidator
  Inherits RowValidatorBase


  ''' <summary>
  ''' Shared constructor validation. The trigger entry's enumeration field must sit in
  ''' fieldToCheck's table and must not be fieldToCheck itself. fieldToCheck must be nullable,
  ''' because the rule demands or forbids DBNull in it.
  ''' </summary>
  Private Sub Check(enumerationValue As EnumerationField.Entry, fieldToCheck As Field)
    If enumerationValue Is Nothing Then Throw New ArgumentNullException("enumerationValue")
    If fieldToCheck Is Nothing Then Throw New ArgumentNullException("fieldToCheck")
    If enumerationValue.Parent.Parent IsNot fieldToCheck.Parent Then
      Throw New ArgumentException( _
       "enumerationValue's parent field and fieldToCheck must belong to the same table.")
    End If
    If enumerationValue.Parent Is fieldToCheck Then
      Throw New ArgumentException( _
       "enumerationValue's parent field must not be the field to check.")
    End If
    If Not fieldToCheck.IsNullable Then
      Throw New ArgumentException( _
       "This rule makes sense only for nullable fields.", "fieldToCheck")
    End If

    myEnumerationValue = enumerationValue
    myFieldToCheck = fieldToCheck
  End Sub


  Public Sub New(triggeringValue As EnumerationField.Entry, _
   condition As CheckCondition, fieldToCheck As Field, _
   nullIsError As Boolean, action As RowValidatorAction)
    MyBase.New(action)

    Check(triggeringValue, fieldToCheck)
    myCondition = condition
    myNullIsError = nullIsError
  End Sub


  ''' <summary>
  ''' Resolves the trigger entry by name from the enumeration field's Entries before the shared
  ''' checks run.
  ''' </summary>
  Public Sub New(enumerationField As EnumerationField, triggeringValueName As String, _
   condition As CheckCondition, fieldToCheck As Field, nullIsError As Boolean, _
   action As RowValidatorAction)
    MyBase.New(action)

    If enumerationField Is Nothing Then Throw New ArgumentNullException("enumerationField")
    If String.IsNullOrEmpty(triggeringValueName) Then _
     Throw New ArgumentNullException("triggeringValueName")

    Check(enumerationField.Entries(triggeringValueName), fieldToCheck)
    myCondition = condition
    myNullIsError = nullIsError
  End Sub


  ''' <summary>
  ''' A DBNull enumeration value triggers the check only for CheckIfFieldHasOtherValue. Otherwise
  ''' the value must equal the trigger for CheckIfFieldHasTriggerValue, and must differ from it for
  ''' both other conditions.
  ''' </summary>
  Public Overrides Sub CheckRow(args As CheckRowArgs)
    Dim currentValue As Object = Me(args, myEnumerationValue.Parent)

    Dim doCheck As Boolean
    If Convert.IsDBNull(currentValue) Then
      doCheck = (myCondition = CheckCondition.CheckIfFieldHasOtherValue)
    Else
      ' Example: under CheckIfFieldHasOtherNonNullValue with a value different from the trigger,
      ' Equals gives False and the right side is False, so doCheck is True.
      doCheck = myEnumerationValue.Value.Equals(currentValue) = _
       (myCondition = CheckCondition.CheckIfFieldHasTriggerValue)
    End If

    If doCheck Then
      ' With nullIsError True an empty fieldToCheck is the error; with False a filled one is.
      If Convert.IsDBNull(Me(args, myFieldToCheck)) = myNullIsError Then
        Dim condition As String = String.Empty
        Dim conditionIsValue As String = String.Empty

        Select Case myCondition
          Case CheckCondition.CheckIfFieldHasTriggerValue : condition = "auf"
          Case CheckCondition.CheckIfFieldHasOtherValue : condition = "nicht auf"
          Case CheckCondition.CheckIfFieldHasOtherNonNullValue
            condition = "ausgefüllt und auf etwas anderes als"
        End Select

        Dim verbStem As String
        If Action = RowValidatorAction.Abort Then
          verbStem = "muss"
        Else
          verbStem = "sollte"
        End If

        Dim errorCondition As String
        If myNullIsError Then
          errorCondition = "ausgefüllt sein"
        Else
          errorCondition = "frei bleiben"
        End If

        args.ErrorMessage = String.Format("Wenn das Feld {0} {1} {2} eingestellt ist, " & _
         "{3} das Feld {4} {5}.", myEnumerationValue.Parent.FriendlyName, _
         condition, myEnumerationValue.FriendlyName, verbStem, _
         myFieldToCheck.FriendlyName, errorCondition)

        args.FocusField = myFieldToCheck
      End If
    End If
  End Sub


  ''' <summary>
  ''' Builds a condition that holds for valid rows. Example: enumeration field Status, trigger value
  ''' 3, field Note, nullIsError True, CheckIfFieldHasTriggerValue gives "Status IS NULL OR Status
  ''' &lt;&gt; 3 OR Note IS NOT NULL".
  ''' </summary>
  Public Overrides Sub AddSqlServerCheckExpression( _
   conditionBuilder As ConditionBuilder)
    Dim skipNulls As String
    If myFieldToCheck.IsNullable Then
      skipNulls = myEnumerationValue.Parent.Name & " IS NULL OR "
    Else
      skipNulls = String.Empty
    End If

    Dim nullCondition As String
    If myNullIsError Then
      nullCondition = "IS NOT NULL"
    Else
      nullCondition = "IS NULL"
    End If

    Dim expression As String = String.Empty
    Select Case myCondition
      Case CheckCondition.CheckIfFieldHasTriggerValue
        expression = "{0}{1} <> {2} OR {3} {4}"
      Case CheckCondition.CheckIfFieldHasOtherValue
        ' This form leaves out skipNulls, so a null enumeration value makes the first part false
        ' and the field rule applies, matching CheckRow, where DBNull triggers the check for this
        ' condition.
        expression = "({1} IS NOT NULL AND {1} = {2}) OR {3} {4}"
      Case CheckCondition.CheckIfFieldHasOtherNonNullValue
        expression = "{0}{1} = {2} OR {3} {4}"
    End Select

    ' The trigger value is inserted through String.Format's text conversion, without quoting.
    conditionBuilder.AddExpression(String.Format(expression, skipNulls, _
     myEnumerationValue.Parent.Name, myEnumerationValue.Value, myFieldToCheck.Name, _
     nullCondition))
  End Sub


#Region "Private State"


  Private myEnumerationValue As EnumerationField.Entry
  Private myCondition As CheckCondition
  Private myFieldToCheck As Field
  Private myNullIsError As Boolean


#End Region


End Class


#End Region


#Region "Comparing With Target Field"


''' <summary>
''' A rule which demands that the second field has the needed value whenever the first 
''' field has the triggering value.
''' </summary>
Public Class BooleanForcesBooleanRowValidator
  Inherits TwoFieldsRowValidatorBase


  Public Sub New(action As RowValidatorAction, firstField As BooleanField, _
   triggeringFirstValue As Boolean, secondField As BooleanField, _
   neededSecondValue As Boolean)
    MyBase.New(action, firstField, secondField)
    myTriggeringFirstValue = triggeringFirstValue
    myNeededSecondValue = neededSecondValue
  End Sub


  Public ReadOnly Property TriggeringFirstValue() As Boolean
    Get
      Return myTriggeringFirstValue
    End Get
  End Property


  Public ReadOnly Property NeededSecondValue() As Boolean
    Get
      Return myNeededSecondValue
    End Get
  End Property


  ''' <summary>
  ''' DirectCast to Boolean expects a non-DBNull value; DBNull makes it throw InvalidCastException.
  ''' </summary>
  Public Function FirstBooleanValue(args As CheckRowArgs) As Boolean
    Return DirectCast(Me(args), Boolean)
  End Function


  Public Function SecondBooleanValue(args As CheckRowArgs) As Boolean
    Return DirectCast(SecondFieldValue(args), Boolean)
  End Function


  Private Function UserFormattedBoolean(b As Boolean) As String
    If b Then Return "aktiviert" Else Return "deaktiviert"
  End Function


  Private Function SqlFormattedBoolean(b As Boolean) As String
    If b Then Return "1" Else Return "0"
  End Function


  ''' <summary>
  ''' ErrorMessage first holds only the verb ("muss" for Abort, "sollte" for Warn) and is then
  ''' passed back into String.Format as {2} to build the full message.
  ''' </summary>
  Public Overrides Sub CheckRow(args As CheckRowArgs)
    If FirstBooleanValue(args) = myTriggeringFirstValue Then
      If SecondBooleanValue(args) <> myNeededSecondValue Then
        Select Case Action
          Case RowValidatorAction.Abort : args.ErrorMessage = "muss"
          Case RowValidatorAction.Warn : args.ErrorMessage = "sollte"
        End Select

        args.ErrorMessage = String.Format("Wenn '{0}' {1} ist, {2} '{3}' {4} sein.", _
         FirstField.FriendlyName, UserFormattedBoolean(myTriggeringFirstValue), _
         args.ErrorMessage, SecondField.FriendlyName, UserFormattedBoolean( _
         myNeededSecondValue))
      End If
    End If
  End Sub


  Public Overrides Sub AddSqlServerCheckExpression( _
   conditionBuilder As ConditionBuilder)
    MyBase.AddSqlServerCheckExpression(conditionBuilder)
    ' Expresses the implication as "first is not the trigger OR second has the needed value";
    ' example: trigger True and needed False give "A = 0 OR B = 0" for columns A and B.
    conditionBuilder.AddExpression(String.Format("{0} = {1} OR {2} = {3}", _
     FirstField.Name, SqlFormattedBoolean(Not myTriggeringFirstValue), _
     SecondField.Name, SqlFormattedBoolean(myNeededSecondValue)))
  End Sub


  Private myTriggeringFirstValue As Boolean
  Private myNeededSecondValue As Boolean


End Class


''' <summary>
''' Aborts or warns when two Guid fields of a row hold the same value, leaving the comparison to
''' ComparingRowValidatorBase with ComparisonType.Unequal.
''' </summary>
Public Class GuidNotEqualRowValidator
  Inherits ComparingRowValidatorBase


  Public Sub New(action As RowValidatorAction, _
   firstField As GuidField, secondField As GuidField)
    MyBase.New(action, firstField, secondField, ComparisonType.Unequal)
  End Sub


  ''' <summary>
  ''' Supplies two message templates, one phrased "darf nicht" and one "sollte nicht", to
  ''' CheckValues in the base class.
  ''' </summary>
  Public Overrides Sub CheckRow(args As CheckRowArgs)
    CheckValues(args, "{0} darf nicht denselben Inhalt wie {1} haben.", _
     "{0} sollte nicht denselben Inhalt wie {1} haben.")
  End Sub


End Class


Partial Public MustInherit Class FromToDurationNotSmallerThanPauseRowValidatorBase(Of _
TFromToField As RangeValidatingField, TFromToValue)
  Inherits RowValidatorBase


  ''' <summary>
  ''' Requires at least one pause field, none of them Nothing, and from, to and all pause fields in
  ''' one table; an empty ParamArray throws ArgumentNullException just like a missing one.
  ''' </summary>
  Protected Sub New(fromField As TFromToField, toField As TFromToField, _
   action As RowValidatorAction, ParamArray pauseFields As TimeSpanTickField())
    MyBase.New(action)

    If fromField Is Nothing Then Throw New ArgumentNullException("fromField")
    If toField Is Nothing Then Throw New ArgumentNullException("toField")
    If pauseFields Is Nothing OrElse pauseFields.Length = 0 Then _
     Throw New ArgumentNullException("pauseFields")
    If fromField.Parent IsNot toField.Parent Then Throw New ArgumentException( _
     "fromField and toField must belong to the same table.")

    For Each timeSpanField As TimeSpanTickField In pauseFields
      If timeSpanField Is Nothing Then _
       Throw New ArgumentException("pauseFields may not contain Nothing.")
      If timeSpanField.Parent IsNot fromField.Parent Then _
       Throw New ArgumentException("All pauseFields must belong to the same table as " & _
       "fromField.")
    Next

    myFromField = fromField
    myToField = toField
    myPauseFields = pauseFields
  End Sub


  Public ReadOnly Property FromField() As TFromToField
    Get
      Return myFromField
    End Get
  End Property


  Public ReadOnly Property ToField() As TFromToField
    Get
      Return myToField
    End Get
  End Property


  ''' <summary>
  ''' Returns a copy, so callers cannot change the stored pause field array.
  ''' </summary>
  Public Function GetPauseFields() As TimeSpanTickField()
    Return DirectCast(myPauseFields.Clone(), TimeSpanTickField())
  End Function


  ''' <summary>
  ''' Example: from 08:00 to 12:00 (4 hours) with pauses of 1 and 3.5 hours gives a 4.5-hour sum
  ''' that exceeds the range, so an error is set; a sum of exactly 4 hours passes. A DBNull endpoint
  ''' skips the check, and a DBNull pause counts as zero.
  ''' </summary>
  Public Overrides Sub CheckRow(args As CheckRowArgs)
    Dim fromValue As Object = Me(args, myFromField)
    Dim toValue As Object = Me(args, myToField)

    If Not (Convert.IsDBNull(fromValue) OrElse Convert.IsDBNull(toValue)) Then

      Dim addedPauseTicks As New TimeSpan(0)
      For Each pauseField As TimeSpanTickField In myPauseFields
        Dim pauseTicks As Object = Me(args, pauseField)
        ' Pause values are Int64 tick counts turned into TimeSpans and summed.
        If Not Convert.IsDBNull(pauseTicks) Then addedPauseTicks += _
         New TimeSpan(DirectCast(pauseTicks, Int64))
      Next

      If addedPauseTicks > GetFromToDuration(CType(fromValue, TFromToValue), _
       CType(toValue, TFromToValue)) Then
        Dim verbStem As String = String.Empty
        Select Case Action
          Case RowValidatorAction.Warn : verbStem = "sollte"
          ' Abort uses "kann" here and Warn uses "sollte".
          Case RowValidatorAction.Abort : verbStem = "kann"
        End Select

        args.ErrorMessage = String.Format("Der Zeitbereich zwischen {0} und {1} " & _
         "{2} nicht kleiner sein als die ", myFromField.FriendlyName, _
         myToField.FriendlyName, verbStem)

        ' A single pause field is named directly; several are listed as a sum, e.g. "Summe der in
        ' den Feldern Pause 1, Pause 2 angegebenen Zeiten."
        If myPauseFields.Length = 1 Then
          args.ErrorMessage &= String.Format(" im Feld {0} angegebene Zeit.", _
           myPauseFields(0).FriendlyName)
        Else
          Dim sb As New System.Text.StringBuilder
          For Each pauseField As TimeSpanTickField In myPauseFields
            If sb.Length = 0 Then sb.Append("Summe der in den Feldern ") _
             Else sb.Append(", ")
            sb.Append(pauseField.FriendlyName)
          Next
          sb.Append(" angegebenen Zeiten.")
          args.ErrorMessage &= sb.ToString
        End If

      End If
    End If
  End Sub


  ''' <summary>
  ''' Builds an OR of "endpoint IS NULL" for each nullable endpoint and "range in ticks &gt;= sum of
  ''' pauses". Example with nullable From, pause P1 and nullable pause P2: "From IS NULL OR
  ''' &lt;range&gt; &gt;= P1 + CONVERT(BIGINT, COALESCE(P2, 0))".
  ''' </summary>
  Public Overrides Sub AddSqlServerCheckExpression( _
   conditionBuilder As ConditionBuilder)
    MyBase.AddSqlServerCheckExpression(conditionBuilder)

    Dim c2 As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
    If FromField.IsNullable Then c2.AddExpression(FromField.Name & " IS NULL")
    If ToField.IsNullable Then c2.AddExpression(ToField.Name & " IS NULL")

    Dim pauseSum As New System.Text.StringBuilder
    For Each pauseField As TimeSpanTickField In myPauseFields
      If pauseSum.Length = 0 Then
        ' The first iteration writes the subclass's range expression and the comparison before the
        ' first pause.
        pauseSum.Append(GetSqlServerFromToRangeInTicksExpression)
        pauseSum.Append(" >= ")
      Else
        pauseSum.Append(" + ")
      End If

      ' Nullable pauses are coalesced to zero, matching CheckRow, which skips DBNull pauses.
      If pauseField.IsNullable Then
        pauseSum.Append(String.Format("CONVERT(BIGINT, COALESCE({0}, 0))", pauseField.Name))
      Else
        pauseSum.Append(pauseField.Name)
      End If
    Next
    c2.AddExpression(pauseSum.ToString)

    conditionBuilder.AddExpression(c2.ToString)
  End Sub


#Region "Private State"


  Private myFromField As TFromToField
  Private myToField As TFromToField
  Private myPauseFields() As TimeSpanTickField


#End Region


End Class


''' <summary>
''' Measures the range between two DateTimeField values as the difference of the dates.
''' </summary>
Public Class FromToDateTimeDurationNotSmallerThanPauseRowValidator
  Inherits FromToDurationNotSmallerThanPauseRowValidatorBase(Of DateTimeField, Date)


  Public Sub New(fromField As DateTimeField, toField As DateTimeField, _
   action As RowValidatorAction, ParamArray pauseFields As TimeSpanTickField())
    MyBase.New(fromField, toField, action, pauseFields)
  End Sub


  Protected Overrides Function GetFromToDuration(fromValue As Date, _
  toValue As Date) As TimeSpan
    Return toValue - fromValue
  End Function


  ''' <summary>
  ''' SQL Server converts a datetime to FLOAT as a day count, so the difference times
  ''' TimeSpan.TicksPerDay (864000000000) gives ticks; e.g. a 0.5-day range yields 432000000000.
  ''' </summary>
  Protected Overrides Function GetSqlServerFromToRangeInTicksExpression() As String
    Return String.Format("CONVERT(BIGINT, " & _
     "(CONVERT(FLOAT, {1}) - CONVERT(FLOAT, {0})) * {2}.0)", _
     FromField.Name, ToField.Name, TimeSpan.TicksPerDay.ToString)
  End Function


End Class


''' <summary>
''' The from and to values themselves are tick counts here, so the range is their plain difference,
''' both in CheckRow and in SQL.
''' </summary>
Public Class FromToTimeSpanDurationNotSmallerThanPauseRowValidator
  Inherits FromToDurationNotSmallerThanPauseRowValidatorBase(Of TimeSpanTickField, Int64)


  Public Sub New(fromField As TimeSpanTickField, toField As TimeSpanTickField, _
   action As RowValidatorAction, ParamArray pauseFields As TimeSpanTickField())
    MyBase.New(fromField, toField, action, pauseFields)
  End Sub


  Protected Overrides Function GetFromToDuration(fromValue As Long, _
   toValue As Long) As TimeSpan
    Return New TimeSpan(toValue - fromValue)
  End Function


  Protected Overrides Function GetSqlServerFromToRangeInTicksExpression() As String
    Return String.Format("{1} - {0}", FromField.Name, ToField.Name)
  End Function


End Class


#End Region


End Namespace
