' Row validators that compare two date/time fields or two tick-based time span fields, plus one
' that limits how many days a to-date may lie after a from-date. The two abstract bases only
' narrow the field types accepted by ComparingRowValidatorBase. Each concrete comparer fixes the
' comparison type and hands CheckValues a pair of German message templates with placeholders {0}
' and {1}. DateRangeNotTooLongRowValidator does its own row check and also emits a SQL Server
' check expression that counts days the same way.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowValidatorTypes
#Region "Date or DateTime"

Public MustInherit Class DateTimeComparingRowValidatorBase
  Inherits ComparingRowValidatorBase

  Protected Sub New( _
  action As RowValidatorAction, _
  firstField As DateTimeField, secondField As DateTimeField, _
  comparison As ComparisonType)

    MyBase.New(action, firstField, secondField, comparison)
  End Sub

End Class


Public Class DateTimeSmallerRowValidator
  Inherits DateTimeComparingRowValidatorBase

  Public Sub New( _
  action As RowValidatorAction, _
  firstField As DateTimeField, secondField As DateTimeField)
    MyBase.New(action, firstField, secondField, ComparisonType.Smaller)
  End Sub

  Public Overrides Sub CheckRow(args As CheckRowArgs)
    Me.CheckValues(args, "{0} muss vor {1} liegen.", "{0} sollte vor {1} liegen.")
  End Sub
End Class


Public Class DateTimeSmallerOrEqualRowValidator
  Inherits DateTimeComparingRowValidatorBase

  Public Sub New( _
  action As RowValidatorAction, _
  firstField As DateTimeField, secondField As DateTimeField)
    MyBase.New(action, firstField, secondField, ComparisonType.SmallerOrEqual)
  End Sub

  Public Overrides Sub CheckRow(args As CheckRowArgs)
    Me.CheckValues(args, "{0} kann nicht nach {1} liegen.", "{0} sollte nicht nach {1} liegen.")
  End Sub
End Class


Public Class DateRangeNotTooLongRowValidator
  Inherits TwoFieldsRowValidatorBase

  Public Sub New( _
  action As RowValidatorAction, _
  fromDateTimeField As DateTimeField, _
  toDateTimeField As DateTimeField, _
  maximumNumberOfDays As Integer)
    MyBase.New(action, fromDateTimeField, toDateTimeField)
    ' Zero allows both values only on the same calendar day. The range is checked only here, as
    ' the property has no setter.
    If maximumNumberOfDays < 0 Then _
     Throw New ArgumentOutOfRangeException("maximumNumberOfDays", "maximumNumberOfDays must not be negative.")
    Me._MaximumNumberOfDays = maximumNumberOfDays
  End Sub

  ''' <summary>
  ''' Rows in which either value is DBNull pass, which matches the IS NULL terms of the check
  ''' expression.
  ''' </summary>
  Public Overrides Sub CheckRow(args As CheckRowArgs)
    If Not (Convert.IsDBNull(Me(args)) Or Convert.IsDBNull(Me.SecondFieldValue(args))) Then
      ' Counts the midnights crossed, like DATEDIFF(D, ...) in the check constraint. Day 1 18:00 to
      ' day 3 09:00 gives 2. A to value before the from value gives a negative count and passes.
      If (DirectCast(Me.SecondFieldValue(args), Date).Date - DirectCast(Me(args), Date).Date).Days > Me.MaximumNumberOfDays Then
        Dim muss As String
        If Me.Action = RowValidatorAction.Abort Then
          muss = "darf"
        Else
          muss = "sollte"
        End If
        ' With 30 days and Action Abort this reads "Das Feld <to> darf nicht mehr als 30 Tage
        ' hinter <from> liegen."; any other action uses "sollte" instead of "darf".
        args.ErrorMessage = String.Format("Das Feld {0} {1} nicht mehr als {2:N0} Tage hinter {3} liegen.", _
         Me.SecondField.FriendlyName, muss, Me.MaximumNumberOfDays, Me.FirstField.FriendlyName _
         )
        args.FocusField = Me.SecondField
      End If
    End If
  End Sub

  ''' <summary>
  ''' Builds an OR of "IS NULL" terms, one for each nullable field, and DATEDIFF(D, from, to) &lt;=
  ''' max. With max 30, 1 March to 31 March gives 30 and passes, while 1 March to 1 April gives 31
  ''' and fails.
  ''' </summary>
  Public Overrides Sub AddSqlServerCheckExpression(conditionBuilder As ConditionBuilder)
    MyBase.AddSqlServerCheckExpression(conditionBuilder)
    Dim subConditionBuilder As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
    If Me.FirstField.IsNullable Then
      subConditionBuilder.AddExpression(Me.FirstField.Name + " IS NULL")
    End If
    If Me.SecondField.IsNullable Then
      subConditionBuilder.AddExpression(Me.SecondField.Name + " IS NULL")
    End If
    subConditionBuilder.AddExpression( _
     String.Format("DATEDIFF(D, {0}, {1}) <= {2}", _
     Me.FirstField.Name, Me.SecondField.Name, Me.MaximumNumberOfDays _
     ))
    conditionBuilder.AddExpression(subConditionBuilder.ToString)
  End Sub

  Public ReadOnly Property MaximumNumberOfDays As Integer

End Class

#End Region

#Region "TimeSpanTick only"

''' <summary>
''' Same pattern as the date/time classes above, but restricted to TimeSpanTickField.
''' </summary>
Public MustInherit Class TimeSpanTickComparingRowValidatorBase
  Inherits ComparingRowValidatorBase

  Protected Sub New( _
  action As RowValidatorAction, _
  firstField As TimeSpanTickField, secondField As TimeSpanTickField, _
  comparison As ComparisonType)

    MyBase.New(action, firstField, secondField, comparison)
  End Sub

End Class


Public Class TimeSpanTickSmallerRowValidator
  Inherits TimeSpanTickComparingRowValidatorBase

  Public Sub New( _
  action As RowValidatorAction, _
  firstField As TimeSpanTickField, secondField As TimeSpanTickField)
    MyBase.New(action, firstField, secondField, ComparisonType.Smaller)
  End Sub

  Public Overrides Sub CheckRow(args As CheckRowArgs)
    Me.CheckValues(args, "{0} muss vor {1} liegen.", "{0} sollte vor {1} liegen.")
  End Sub
End Class


Public Class TimeSpanTickSmallerOrEqualRowValidator
  Inherits TimeSpanTickComparingRowValidatorBase

  Public Sub New( _
  action As RowValidatorAction, _
  firstField As TimeSpanTickField, secondField As TimeSpanTickField)
    MyBase.New(action, firstField, secondField, ComparisonType.SmallerOrEqual)
  End Sub

  Public Overrides Sub CheckRow(args As CheckRowArgs)
    Me.CheckValues(args, "{0} kann nicht nach {1} liegen.", "{0} sollte nicht nach {1} liegen.")
  End Sub
End Class

#End Region

End Namespace
