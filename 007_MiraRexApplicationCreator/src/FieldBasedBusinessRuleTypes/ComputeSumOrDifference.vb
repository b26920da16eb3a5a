' Keeps a numeric result field equal to the sum of some fields minus the sum of others in the same
' row. Action chooses integer, Decimal or Double arithmetic according to the result field's type.
' Each Compute function returns Nothing when the value cannot be computed. Action then either
' writes the converted result or clears the field, and can toggle the enabled state of the
' result's control through args.Connector. All settings are fixed at construction and validated by
' NewInternal.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace FieldBasedBusinessRuleTypes
Public Class ComputeSumOrDifference

    Inherits FieldBasedBusinessRuleBase

    ''' <summary>
    ''' When True, null operands count as 0; when False, a single null operand makes the whole
    ''' result not computable.
    ''' </summary>
    Private myTreatNullAsZero As Boolean

    ''' <summary>
    ''' When True, the result control is disabled while a value is computed and enabled again when
    ''' it is not, so users can type a value only in the latter case.
    ''' </summary>
    Private myDisableResultFieldIfComputable As Boolean

    ''' <summary>
    ''' When True, a result that cannot be computed resets the field to its default, or to null when
    ''' it has none; when False, the previous value stays.
    ''' </summary>
    Private myClearResultFieldIfNotComputable As Boolean

    Private myResult As NumericField

    Private myFieldsToAdd() As NumericField

    Private myFieldsToSubtract() As NumericField

    ''' <summary>
    ''' Returns Nothing for a missing or empty array, which the Compute functions treat as having no
    ''' operands. Otherwise it returns the same array after checking that every element is set and
    ''' belongs to the result's table.
    ''' </summary>
    Private Function CheckParameters(ByVal source() As NumericField, ByVal parent As Table) As NumericField()
        If source Is Nothing OrElse source.Length = 0 Then Return Nothing
        For Each sourceField As NumericField In source
            If sourceField Is Nothing Then
                Throw New ArgumentException("No field passed may be Nothing.")
            ElseIf sourceField.Parent IsNot parent Then
                Throw New ArgumentException("All fields passed must belong to the same table.")
            End If
        Next
        Return source
    End Function

    Private Sub NewInternal(ByVal treatNullAsZero As Boolean, ByVal result As NumericField, ByVal disableResultIfComputable As Boolean, ByVal clearResultFieldIfNotComputable As Boolean, ByVal fieldsToAdd() As NumericField, ByVal fieldsToSubtract() As NumericField)

        If result Is Nothing Then Throw New ArgumentNullException("result")

        myFieldsToAdd = CheckParameters(fieldsToAdd, result.Parent)
        myFieldsToSubtract = CheckParameters(fieldsToSubtract, result.Parent)

        myTreatNullAsZero = treatNullAsZero
        myDisableResultFieldIfComputable = disableResultIfComputable
        myClearResultFieldIfNotComputable = clearResultFieldIfNotComputable
        myResult = result

    End Sub

    ''' <summary>
    ''' The ParamArray form covers pure sums; use the other overload to subtract fields.
    ''' </summary>
    Public Sub New(ByVal treatNullAsZero As Boolean, ByVal result As NumericField, ByVal disableResultFieldIfComputable As Boolean, ByVal clearResultFieldIfNotComputable As Boolean, ByVal ParamArray fieldsToAdd() As NumericField)
        NewInternal(treatNullAsZero, result, disableResultFieldIfComputable, clearResultFieldIfNotComputable, fieldsToAdd, Nothing)
    End Sub

    Public Sub New(ByVal treatNullAsZero As Boolean, ByVal result As NumericField, ByVal disableResultFieldIfComputable As Boolean, ByVal clearResultFieldIfNotComputable As Boolean, ByVal fieldsToAdd() As NumericField, ByVal fieldsToSubtract() As NumericField)
        NewInternal(treatNullAsZero, result, disableResultFieldIfComputable, clearResultFieldIfNotComputable, fieldsToAdd, fieldsToSubtract)
    End Sub

    ''' <summary>
    ''' Example with treatNullAsZero False: adding 5 and null and subtracting 2 returns Nothing as
    ''' soon as the null is met; with True the result is 3. Nothing is the not-computable signal,
    ''' which is distinct from a 0 result.
    ''' </summary>
    Private Function ComputeLong(ByVal row As DataRow, ByVal handleTimeSpanMidnight As Boolean) As Object

        Dim result As Long = 0

        If myFieldsToAdd IsNot Nothing Then
            For Each field As NumericField In myFieldsToAdd
                Dim value As Object = Me(row, field)
                If Not Convert.IsDBNull(value) Then
                    result += CLng(value)
                ElseIf Not myTreatNullAsZero Then
                    Return Nothing
                End If
            Next
        End If

        If myFieldsToSubtract IsNot Nothing Then
            For Each field As NumericField In myFieldsToSubtract
                Dim value As Object = Me(row, field)
                If Not Convert.IsDBNull(value) Then
                    result -= CLng(value)
                ElseIf Not myTreatNullAsZero Then
                    Return Nothing
                End If
            Next
        End If

        ' 864000000000 ticks make one day, so a negative tick difference wraps across midnight:
        ' end 08:00 minus start 22:00 is -14 hours and becomes 10 hours.
        If handleTimeSpanMidnight And result < 0 Then
            result += 864000000000L
        End If

        Return result

    End Function

    Private Function ComputeDecimal(ByVal row As DataRow) As Object

        Dim result As Decimal = 0

        If myFieldsToAdd IsNot Nothing Then
            For Each field As NumericField In myFieldsToAdd
                Dim value As Object = Me(row, field)
                If Not Convert.IsDBNull(value) Then
                    result += CDec(value)
                ElseIf Not myTreatNullAsZero Then
                    Return Nothing
                End If
            Next
        End If

        If myFieldsToSubtract IsNot Nothing Then
            For Each field As NumericField In myFieldsToSubtract
                Dim value As Object = Me(row, field)
                If Not Convert.IsDBNull(value) Then
                    result -= CDec(value)
                ElseIf Not myTreatNullAsZero Then
                    Return Nothing
                End If
            Next
        End If

        Return result

    End Function

    Private Function ComputeFloat(ByVal row As DataRow) As Object

        Dim result As Double = 0

        If myFieldsToAdd IsNot Nothing Then
            For Each field As NumericField In myFieldsToAdd
                Dim value As Object = Me(row, field)
                If Not Convert.IsDBNull(value) Then
                    result += CDbl(value)
                ElseIf Not myTreatNullAsZero Then
                    Return Nothing
                End If
            Next
        End If

        If myFieldsToSubtract IsNot Nothing Then
            For Each field As NumericField In myFieldsToSubtract
                Dim value As Object = Me(row, field)
                If Not Convert.IsDBNull(value) Then
                    result -= CDbl(value)
                ElseIf Not myTreatNullAsZero Then
                    Return Nothing
                End If
            Next
        End If

        Return result

    End Function

    Public Overrides Sub Action(ByVal args As FieldBasedBusinessRuleBase.ActionArgs)

        Dim result As Object
        If TypeOf myResult Is IntegerField OrElse TypeOf myResult Is LongIntegerField Then
            ' The midnight wrap applies only when the result field is one of the integer field
            ' types checked above and is also a TimeSpanTickField.
            result = ComputeLong(args.Row, TypeOf myResult Is TimeSpanTickField)
        ElseIf TypeOf myResult Is DecimalField Then
            result = ComputeDecimal(args.Row)
        Else
            result = ComputeFloat(args.Row)
        End If

        If result Is Nothing Then
            If myClearResultFieldIfNotComputable Then
                If myResult.HasDefault Then
                    Me(args.Row, myResult) = myResult.UntypedDefaultValue
                Else
                    Me(args.Row, myResult) = DBNull.Value
                End If
            End If
            If myDisableResultFieldIfComputable Then args.Connector.EnableControl(myResult, True)
        Else
            ' ChangeType converts the Long, Decimal or Double into the result field's DataType
            ' before it is stored.
            Me(args.Row, myResult) = Convert.ChangeType(result, myResult.DataType)
            If myDisableResultFieldIfComputable Then args.Connector.EnableControl(myResult, False)
        End If

    End Sub

End Class
End Namespace
