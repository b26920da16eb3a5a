' Float field for fractions. The two-argument constructor fixes the range at 0 to 1, so 0.25 means
' a quarter. Every constructor sets the format to DefaultFormatString after the base constructor
' has run.
Namespace FieldTypes
Public Class PercentField

    Inherits FloatField

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
        MyBase.New(name, isNullable, 0, 1)
        Me.FormatString = DefaultFormatString
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Double, ByVal maxValue As Double)
        MyBase.New(name, isNullable, minValue, maxValue)
        Me.FormatString = Me.DefaultFormatString
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Double, ByVal maxValue As Double, ByVal defaultValue As Double)
        MyBase.New(name, isNullable, minValue, maxValue)
        ' The default is assigned after the base constructor has set the range.
        Me.DefaultValue = defaultValue
        Me.FormatString = Me.DefaultFormatString
    End Sub

End Class
End Namespace
