' Provides a calculator that writes field1 minus field2 into resultField by handing a subtraction
' lambda to BinaryOperatorCalculatorBase. The file also declares Calculate, the delegate shape for
' two-Decimal operations.
Namespace FieldBasedBusinessRuleTypes

  Partial Public Class DifferenceCalculator
    Inherits BinaryOperatorCalculatorBase

    ''' <summary>
    ''' resultField receives field1 minus field2.
    ''' </summary>
    Public Sub New(ByVal field1 As NumericField, ByVal field2 As NumericField, ByVal resultField As NumericField)
      ' Operand order matters: field1 = 10 and field2 = 3 give 7, swapped they give -7.
      MyBase.New(field1, field2, resultField, Function(value1, value2) value1 - value2)
    End Sub

  End Class

  Public Delegate Function Calculate(ByVal value1 As Decimal, ByVal value2 As Decimal) As Decimal

End Namespace
