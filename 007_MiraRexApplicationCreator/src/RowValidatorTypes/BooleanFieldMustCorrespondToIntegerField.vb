' Validates that a boolean field and an integer field of one table agree: an active boolean
' demands 1 and an inactive one demands 0 in the integer field. The constructor checks the fields
' once, CheckRow tests each row in code, and AddSqlServerCheckExpression states the same pairing
' as a SQL Server check condition.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowValidatorTypes
  Public Class BooleanFieldMustCorrespondToIntegerField
    Inherits RowValidatorBase

    Public ReadOnly Property BooleanField As BooleanField
      Get
        Return _BooleanField
      End Get
    End Property
    Private ReadOnly _BooleanField As BooleanField

    Public ReadOnly Property IntegerField As IntegerField
      Get
        Return _IntegerField
      End Get
    End Property
    Private ReadOnly _IntegerField As IntegerField

    Public Sub New(action As RowValidatorAction, booleanField As BooleanField, integerField As IntegerField)

      MyBase.New(action)

      If booleanField Is Nothing Then Throw New ArgumentNullException("booleanField")
      If integerField Is Nothing Then Throw New ArgumentNullException("integerField")
      If booleanField.Parent Is Nothing Then Throw New ArgumentException("booleanField must belong to a table.", "booleanField")
      If booleanField.Parent IsNot integerField.Parent Then Throw New ArgumentException("booleanField and integerField must belong to the same table.")

      ' The integer range must contain both 0 and 1, or one boolean state could never be matched;
      ' for example, a range of 1 to 10 is rejected because MinValue 1 > 0.
      If integerField.MinValue > 0 OrElse integerField.MaxValue < 1 Then Throw New ArgumentException("integerField must allow 0 and 1", "integerField")

      _BooleanField = booleanField
      _IntegerField = integerField
    End Sub

    Public Overrides Sub CheckRow(args As CheckRowArgs)

      If args Is Nothing Then Throw New ArgumentNullException("args")

      ' Only a stored True counts as active; DBNull and False both count as inactive.
      Dim boolValue = True.Equals(args.Row(BooleanField.Name))
      Dim intValue = args.Row(IntegerField.Name)

      Dim intValueInteger As Integer
      ' A null integer becomes -1, which matches neither 0 nor 1, so a null integer always fails
      ' the check.
      If Convert.IsDBNull(intValue) Then
        intValueInteger = -1
      Else
        intValueInteger = CInt(intValue)
      End If

      If (boolValue AndAlso intValueInteger <> 1) OrElse (Not boolValue AndAlso intValueInteger <> 0) Then
        args.ErrorMessage = String.Format("Das Feld {0} muss 0 bzw. 1 enthalten, wenn das Feld {1} deaktiviert bzw. aktiviert ist.", IntegerField.FriendlyName, BooleanField.FriendlyName)
        args.FocusField = IntegerField
      End If
    End Sub

    Public Overrides Sub AddSqlServerCheckExpression(conditionBuilder As ConditionBuilder)
      conditionBuilder.AddExpression(String.Format("(({0} = 0 AND {1} = 0) OR ({0} = 1 AND {1} = 1))", BooleanField.Name, IntegerField.Name))
    End Sub

  End Class
End Namespace
