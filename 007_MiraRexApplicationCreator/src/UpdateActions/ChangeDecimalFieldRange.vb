Imports MiraRex.ApplicationCreator.FieldTypes

Namespace UpdateActions

  ''' <summary>
  ''' Class for changing a decimal field range
  ''' </summary>
  Public Class ChangeDecimalFieldRange
    Inherits ChangeFieldRangeBase(Of DecimalField, Decimal)
    ''' <param name="field">The decimal field whose range will be set.</param>
    ''' <param name="newMinValue">The new min value.</param>
    ''' <param name="newMaxValue">The new max value.</param>
    Public Sub New(field As DecimalField, newMinValue As Decimal, newMaxValue As Decimal)
      MyBase.New(field, newMinValue, newMaxValue)
      ' The field's definition takes the new range right away, when the action is constructed.
      Me.Field.SetRange(newMinValue, newMaxValue)
    End Sub
  End Class
End Namespace
