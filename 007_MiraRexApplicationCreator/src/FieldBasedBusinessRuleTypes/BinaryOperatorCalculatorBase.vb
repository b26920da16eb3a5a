' Base class for rules that compute one numeric field from two others, using a caller-supplied
' Calculate delegate over Decimals. The constructor passes the three fields to
' NumericCalculatorBase, which rejects Nothing and fields from different tables, and only then
' checks the delegate. Action reads both operands from the row, then writes either the delegate's
' result or a null into ResultField.
Namespace FieldBasedBusinessRuleTypes
Public MustInherit Class BinaryOperatorCalculatorBase
    Inherits NumericCalculatorBase

    Private _Field1 As NumericField
    Private _Field2 As NumericField
    Private _ResultField As NumericField
    Private _Calculate As Calculate

    Public ReadOnly Property Field1() As NumericField
        Get
            Return _Field1
        End Get
    End Property

    Public ReadOnly Property Field2() As NumericField
        Get
            Return _Field2
        End Get
    End Property

    Public ReadOnly Property ResultField() As NumericField
        Get
            Return _ResultField
        End Get
    End Property

    Public ReadOnly Property Calculate() As Calculate
        Get
            Return _Calculate
        End Get
    End Property

    Protected Sub New(ByVal field1 As NumericField, ByVal field2 As NumericField, ByVal _
 resultField As NumericField, ByVal calculate As Calculate)
        MyBase.New(New NumericField() {field1, field2, resultField})
        If calculate Is Nothing Then Throw New ArgumentNullException("calculate")
        _Field1 = field1
        _Field2 = field2
        _ResultField = resultField
        _Calculate = calculate
    End Sub

    Public Overrides Sub Action(ByVal args As FieldBasedBusinessRuleBase.ActionArgs)
        Dim value1 As Object = args.Row.Item(Field1.Name)
        Dim value2 As Object = args.Row.Item(Field2.Name)
        Dim result As Object = args.Row.Item(ResultField.Name)
        ' If either operand is null, the result becomes null, and it is written only when it is
        ' not null already.
        If Convert.IsDBNull(value1) OrElse Convert.IsDBNull(value2) Then
            If Not Convert.IsDBNull(result) Then args.Row.Item(ResultField.Name) = DBNull.Value
        Else
            Dim calculatedResult As Decimal = Me.Calculate.Invoke(CDec(value1), CDec(value2))
            ' Because the result is written only when it differs, an unchanged result causes no
            ' assignment to the row.
            If Not Field.AreValuesEqual(result, calculatedResult) Then
                args.Row.Item(ResultField.Name) = calculatedResult
            End If
        End If
    End Sub

End Class
End Namespace
