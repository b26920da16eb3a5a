' Checks that ToField minus FromField in the same row does not exceed MaxRange, and skips rows
' where either value is DBNull. The same rule is also produced as a SQL Server check expression in
' which nullable fields may be null.
Namespace RowValidatorTypes
Public Class NumericRangeNotTooLargeRowValidator
	Inherits RowValidatorBase

#Region "Properties"
	Public ReadOnly Property FromField() As NumericField

	Public ReadOnly Property ToField() As NumericField

	Public ReadOnly Property MaxRange() As Decimal
#End Region


#Region "Constructor"
	Public Sub New(ByVal action As RowValidatorAction, ByVal fromField As NumericField, ByVal toField As NumericField, ByVal maxRange As Decimal)
		MyBase.New(action)
		If fromField Is Nothing Then Throw New ArgumentNullException("fromField")
		If toField Is Nothing Then Throw New ArgumentNullException("toField")
		If fromField.Parent Is Nothing Then Throw New ArgumentException("fromField must belong to a table.", "fromField")
		If fromField.Parent IsNot toField.Parent Then Throw New ArgumentException("fromField and toField must belong to the same table.")
		If maxRange <= 0 Then Throw New ArgumentOutOfRangeException("maxRange", "maxRange must be greater than 0.")
		_FromField = fromField
		_ToField = toField
		_MaxRange = maxRange
	End Sub
#End Region

#Region "Methods"
	Public Overrides Sub CheckRow(ByVal args As CheckRowArgs)
		If args Is Nothing Then Throw New ArgumentNullException("args")
		Dim fromValue As Object = args.Row.Item(FromField.Name)
		Dim toValue As Object = args.Row.Item(ToField.Name)
        If Not Convert.IsDBNull(fromValue) AndAlso Not Convert.IsDBNull(toValue) Then
            ' Only a positive overshoot fails; a reversed range gives a negative difference and
            ' passes. Example: from 10 and to 25 with MaxRange 10 gives 15 > 10, so the message is
            ' set and the focus moves to ToField.
            If CDec(toValue) - CDec(fromValue) > MaxRange Then
                ' Abort is worded "darf", any other action "sollte"; the limit uses FromField's
                ' formatting.
                args.ErrorMessage = String.Format("Die Differenz zwischen '{0}' und '{1}' {2} nicht größer als {3} sein.", _
                                                  FromField.FriendlyName, _
                                                  ToField.FriendlyName, _
                                                  If(Action = RowValidatorAction.Abort, _
                                                     "darf", "sollte"), _
                                                  FromField.FormatValue(MaxRange))
                args.FocusField = ToField
            End If
        End If
    End Sub

    Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder)
        ' The alternatives are joined with OR: an IS NULL term for each nullable field, plus the
        ' difference test. A non-nullable field gets no null term, so it must meet the difference
        ' test.
        Dim temp As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
        If FromField.IsNullable Then temp.AddExpression(FromField.Name & " IS NULL")
        If ToField.IsNullable Then temp.AddExpression(ToField.Name & " IS NULL")
        temp.AddExpression(ToField.Name & " - " & FromField.Name & " <= " & FromField.FormatValueForSqlServer(MaxRange))
        conditionBuilder.AddExpression(temp.ToString())
    End Sub
#End Region

End Class
End Namespace
