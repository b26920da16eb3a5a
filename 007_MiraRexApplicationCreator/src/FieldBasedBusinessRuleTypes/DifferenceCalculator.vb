Namespace FieldBasedBusinessRuleTypes

  Partial Public Class DifferenceCalculator
    Inherits BinaryOperatorCalculatorBase

  End Class

  ''' <summary>
  ''' Combines two Decimal operands into one Decimal result.
  ''' </summary>
  Public Delegate Function Calculate(ByVal value1 As Decimal, ByVal value2 As Decimal) As Decimal

End Namespace
