Namespace RowValidatorTypes
''' <summary>
''' Compares two numeric fields of the same table row, both in memory through CheckRow and in the
''' database through a SQL Server CHECK expression built from the same pair of fields.
''' </summary>
Public Class NumericFieldsShallBeEqualRowValidator
    Inherits RowValidatorBase

#Region "Properties"
    Public ReadOnly Property TargetValueField() As NumericField

    Public ReadOnly Property ActualValueField() As NumericField
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Rejects null fields, the same field passed twice (compared by reference), and fields whose
    ''' Parent objects differ, so both names always refer to columns of one row.
    ''' </summary>
    Public Sub New(ByVal action As RowValidatorAction, ByVal targetValueField As NumericField, ByVal actualValueField As NumericField)
        MyBase.New(action)
        If targetValueField Is Nothing Then Throw New ArgumentNullException("targetValueField")
        If actualValueField Is Nothing Then Throw New ArgumentNullException("actualValueField")
        If targetValueField Is actualValueField Then Throw New ArgumentException("targetValueField and actualValueField must be different fields.")
        If targetValueField.Parent IsNot actualValueField.Parent Then Throw New ArgumentException("targetValueField and actualValueField must belong to the same table.")

        _TargetValueField = targetValueField
        _ActualValueField = actualValueField
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Leaves args.ErrorMessage untouched when the values match or either is DBNull; it only sets
    ''' the message on a real mismatch.
    ''' </summary>
    Public Overrides Sub CheckRow(ByVal args As CheckRowArgs)
        Dim TargetValue As Object = args.Row.Item(TargetValueField.Name)
        Dim ActualValue As Object = args.Row.Item(ActualValueField.Name)
        ' The check is skipped if either value is DBNull. Both values are converted with CDec.
        If Not Convert.IsDBNull(TargetValue) AndAlso Not Convert.IsDBNull(ActualValue) _
            AndAlso CDec(TargetValue) <> CDec(ActualValue) _
        Then
            Dim ActionString As String
            ' Only the Abort action gives the stronger "muss"; every other action gives "sollte".
            If Action = RowValidatorAction.Abort Then
                ActionString = "muss"
            Else
                ActionString = "sollte"
            End If
            Dim ComparisonString As String
            ' Example: target 100 and actual 97.5 give "um 2.5 zu klein", with 2.5 shown via
            ' ActualValueField.FormatValue.
            If CDec(ActualValue) < CDec(TargetValue) Then
                ComparisonString = "klein"
            Else
                ComparisonString = "groß"
            End If
            ' The message uses the current culture. The difference is absolute, so its sign shows
            ' only through ComparisonString, and it is formatted by the actual field.
            args.ErrorMessage = String.Format( _
                Globalization.CultureInfo.CurrentCulture _
                , "{0} {1} denselben Wert wie {2} enthalten, ist aber um {3} zu {4}.", _
                ActualValueField.FriendlyName, ActionString, _
                TargetValueField.FriendlyName, ActualValueField.FormatValue( _
                    args.Transaction, Math.Abs(CDec(ActualValue) - CDec(TargetValue)) _
                ), ComparisonString _
            )
        End If
    End Sub

    ''' <summary>
    ''' The same field names are written into the SQL text unquoted, as column names.
    ''' </summary>
    Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder)

        ' If exactly one side is NULL, "=" yields UNKNOWN, which a CHECK constraint accepts. This
        ' matches CheckRow ignoring DBNull. The IS NULL branch only adds the case where both are
        ' NULL.
        If TargetValueField.IsNullable And ActualValueField.IsNullable Then
            conditionBuilder.AddExpression( _
                String.Format(Globalization.CultureInfo.InvariantCulture, _
                  "({0} IS NULL AND {1} IS NULL) OR {0} = {1}", _
                TargetValueField.Name, ActualValueField.Name))
        Else
            ' The plain equality is also used when only one of the two fields is nullable.
            conditionBuilder.AddExpression( _
                String.Format(Globalization.CultureInfo.InvariantCulture, _
                "{0} = {1}", _
              TargetValueField.Name, ActualValueField.Name))
        End If
    End Sub
#End Region

End Class
End Namespace
