' Checks how many of a group of boolean fields in a row are set, against one of six rules, both
' while a row is edited and as a SQL Server check constraint. CheckRow counts the set fields,
' picks a German message by rule and action, and lists every field's friendly name.
' AddSqlServerCheckExpression turns the same rule into SQL from the Add helpers, combining NoneSet
' with ExactlyOneSet or AllSet for the two compound rules. Both constructors go through SetFields,
' which fixes the field array that all other members read.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowValidatorTypes
Public Class BooleanFieldsSetRowValidator
  Inherits RowValidatorBase

  Public Enum CheckType
    ExactlyOneSet
    OneOrMoreSet
    ZeroOrOneSet
    AllSetOrAllNotSet
    NoneSet
    AllSet
  End Enum

  ''' <summary>
  ''' An empty array is rejected with ArgumentNullException just like Nothing, and any Nothing
  ''' element with ArgumentException. Later members can therefore index the first field and read
  ''' every name without checks.
  ''' </summary>
  Private Sub SetFields(fields As BooleanField())
    If fields Is Nothing OrElse fields.Length = 0 Then Throw New ArgumentNullException("fields")
    If Array.IndexOf(fields, CType(Nothing, BooleanField)) >= 0 Then Throw New ArgumentException("fields darf keine Nothing-Elemente enthalen.")
    Me.myFields = fields
  End Sub

  Public Sub New(action As RowValidatorAction, firstField As BooleanField, secondField As BooleanField, check As CheckType)
    MyBase.New(action)
    SetFields(New BooleanField() {firstField, secondField})
    _Check = check
  End Sub

  Public Sub New(action As RowValidatorAction, fields As BooleanField(), check As CheckType)
    MyBase.New(action)
    SetFields(fields)
    _Check = check
  End Sub


  Public Overrides Sub CheckRow(args As CheckRowArgs)
    Dim sb As System.Text.StringBuilder = Nothing
    Dim numSet As Integer = 0
    ' Focus moves to the last set field before any rule is tested. If no field is set and the rule
    ' fails, the end of the method falls back to the first field.
    For Each boolField As BooleanField In Me.myFields
      If DirectCast(Me(args, boolField), Boolean) Then
        numSet += 1
        args.FocusField = boolField
      End If
    Next
    ' With three fields, numSet 0 fails ExactlyOneSet, OneOrMoreSet and AllSet. numSet 2 passes
    ' only OneOrMoreSet. numSet 3 passes only OneOrMoreSet, AllSetOrAllNotSet and AllSet.
    Select Case Me.Check
      Case CheckType.ExactlyOneSet
        If numSet <> 1 Then
          ' Only Warn and Abort produce a message. Any other action leaves sb Nothing, so no
          ' error is reported.
          Select Case Me.Action
            Case RowValidatorAction.Warn
              sb = New System.Text.StringBuilder("Von den folgenden Feldern sollte genau eines aktiviert sein: ")
            Case RowValidatorAction.Abort
              sb = New System.Text.StringBuilder("Von den folgenden Feldern muss genau eines aktiviert sein: ")
          End Select
        End If
      Case CheckType.OneOrMoreSet
        If numSet = 0 Then
          Select Case Me.Action
            Case RowValidatorAction.Warn
              sb = New System.Text.StringBuilder("Von den folgenden Feldern sollte mindestens eines aktiviert sein: ")
            Case RowValidatorAction.Abort
              sb = New System.Text.StringBuilder("Von den folgenden Feldern muss mindestens eines aktiviert sein: ")
          End Select
        End If
      Case CheckType.ZeroOrOneSet
        If numSet > 1 Then
          Select Case Me.Action
            Case RowValidatorAction.Warn
              sb = New System.Text.StringBuilder("Von den folgenden Feldern sollte höchstens eines aktiviert sein: ")
            Case RowValidatorAction.Abort
              sb = New System.Text.StringBuilder("Von den folgenden Feldern darf höchstens eines aktiviert sein: ")
          End Select
        End If
      Case CheckType.AllSetOrAllNotSet
        If numSet <> 0 And numSet <> Me.myFields.Length Then
          Select Case Me.Action
            Case RowValidatorAction.Warn
              sb = New System.Text.StringBuilder("Die folgenden Felder sollten entweder alle aktiviert oder alle nicht aktiviert sein: ")
            Case RowValidatorAction.Abort
              sb = New System.Text.StringBuilder("Die folgenden Felder müssen entweder alle aktiviert oder alle nicht aktiviert sein: ")
          End Select
        End If
      Case CheckType.NoneSet
        If numSet <> 0 Then
          Select Case Me.Action
            Case RowValidatorAction.Warn
              sb = New System.Text.StringBuilder("Die folgenden Felder sollten nicht aktiviert sein: ")
            Case RowValidatorAction.Abort
              sb = New System.Text.StringBuilder("Die folgenden Felder dürfen nicht aktiviert sein: ")
          End Select
        End If
      Case CheckType.AllSet
        If numSet <> Me.myFields.Length Then
          Select Case Me.Action
            Case RowValidatorAction.Warn
              sb = New System.Text.StringBuilder("Die folgenden Felder sollten aktiviert sein: ")
            Case RowValidatorAction.Abort
              sb = New System.Text.StringBuilder("Die folgenden Felder müssen aktiviert sein: ")
          End Select
        End If
    End Select
    If sb IsNot Nothing Then
      ' The message names all fields, not only the set ones, separated by ", ". The flag turns
      ' True after the first name, so no separator precedes it.
      Dim first As Boolean = False
      For Each boolField As BooleanField In Me.myFields
        If first Then
          sb.Append(", ")
        Else
          first = True
        End If
        sb.Append(boolField.FriendlyName)
      Next
      args.ErrorMessage = sb.ToString
      If args.FocusField Is Nothing Then args.FocusField = Me.myFields(0)
    End If
  End Sub

  ''' <summary>
  ''' The OR group of "field = 1" terms is added to cb as a single expression, so the caller's
  ''' connecting operator applies to the group as a whole.
  ''' </summary>
  Private Sub AddOneOrMoreSet(cb As ConditionBuilder)
    Dim sub_cb As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
    For Each boolField As BooleanField In Me.myFields
      sub_cb.AddExpression(boolField.Name + " = 1")
    Next
    cb.AddExpression(sub_cb.ToString)
  End Sub


  ''' <summary>
  ''' Requires every field to be 0. AddAllSet below has the same shape with = 1.
  ''' </summary>
  Private Sub AddNoneSet(cb As ConditionBuilder)
    Dim sub_cb As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithAnd)
    For Each boolField As BooleanField In Me.myFields
      sub_cb.AddExpression(boolField.Name + " = 0")
    Next
    cb.AddExpression(sub_cb.ToString)
  End Sub

  Private Sub AddAllSet(cb As ConditionBuilder)
    Dim sub_cb As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithAnd)
    For Each boolField As BooleanField In Me.myFields
      sub_cb.AddExpression(boolField.Name + " = 1")
    Next
    cb.AddExpression(sub_cb.ToString)
  End Sub

  ''' <summary>
  ''' For A, B and C this yields three terms, one per field, each listing that field = 1 and the
  ''' other two = 0. The terms are joined by OR, so the row passes only when exactly one field is 1.
  ''' </summary>
  Private Sub AddExactlyOneSet(cb As ConditionBuilder)
    Dim conditionOneIsSet As ConditionBuilder
    Dim subConditionBuilder As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
    For Each boolField As BooleanField In Me.myFields
      conditionOneIsSet = New ConditionBuilder
      For Each otherField As BooleanField In Me.myFields
        If boolField Is otherField Then
          conditionOneIsSet.AddExpression(otherField.Name + " = 1")
        Else
          conditionOneIsSet.AddExpression(otherField.Name + " = 0")
        End If
      Next
      subConditionBuilder.AddExpression(conditionOneIsSet.ToString)
    Next
    cb.AddExpression(subConditionBuilder.ToString)
  End Sub

  ''' <summary>
  ''' The base expression is added first, then the rule. ZeroOrOneSet becomes (none set) OR (exactly
  ''' one set) and AllSetOrAllNotSet becomes (none set) OR (all set), each as one expression in the
  ''' caller's builder.
  ''' </summary>
  Public Overrides Sub AddSqlServerCheckExpression(conditionBuilder As ConditionBuilder)
    MyBase.AddSqlServerCheckExpression(conditionBuilder)

    Select Case Me.Check
      Case CheckType.ExactlyOneSet
        AddExactlyOneSet(conditionBuilder)

      Case CheckType.OneOrMoreSet
        AddOneOrMoreSet(conditionBuilder)

      Case CheckType.ZeroOrOneSet
        Dim cb As ConditionBuilder
        cb = New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
        AddNoneSet(cb)
        AddExactlyOneSet(cb)
        conditionBuilder.AddExpression(cb.ToString)

      Case CheckType.AllSetOrAllNotSet
        Dim cb As ConditionBuilder
        cb = New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
        AddNoneSet(cb)
        AddAllSet(cb)
        conditionBuilder.AddExpression(cb.ToString)

      Case CheckType.NoneSet
        AddNoneSet(conditionBuilder)

      Case CheckType.AllSet
        AddAllSet(conditionBuilder)

    End Select
  End Sub

  Public ReadOnly Property Check As CheckType

  Private myFields As BooleanField()

End Class
End Namespace
