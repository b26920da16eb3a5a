Namespace FieldTypes
  Public Class PercentField
    Inherits FloatField
    Public Const DefaultFormatString As String = "P2"

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
      ' Values are fractions, so the range 0..1 covers 0 % to 100 %, e.g. 0.25 is 25 %.
      MyBase.new(name, isNullable, 0, 1)
      FormatString = DefaultFormatString
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Double, ByVal maxValue As Double)
      MyBase.New(name, isNullable, minValue, maxValue)
      FormatString = DefaultFormatString
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Double, ByVal maxValue As Double, ByVal defaultValue As Double)
      MyBase.New(name, isNullable, minValue, maxValue)
      ' The default is set after the range and not checked against it.
      Me.DefaultValue = defaultValue
      FormatString = DefaultFormatString
    End Sub

  End Class
End Namespace
