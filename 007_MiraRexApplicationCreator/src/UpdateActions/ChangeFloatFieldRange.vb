Imports MiraRex.ApplicationCreator.FieldTypes

Namespace UpdateActions

  ''' <summary>
  ''' Class for changing a float field range.
  ''' </summary>
  Public Class ChangeFloatFieldRange
    Inherits ChangeFieldRangeBase(Of FloatField, Double)
    ''' <param name="field">The float field whose range will be set.</param>
    ''' <param name="newMinValue">The new min value.</param>
    ''' <param name="newMaxValue">The new max value.</param>
    Public Sub New(field As FloatField, newMinValue As Double, newMaxValue As Double)
      MyBase.New(field, newMinValue, newMaxValue)
      ' The field's definition takes the new range right away, when the action is constructed.
      Me.Field.SetRange(newMinValue, newMaxValue)
    End Sub
  End Class
End Namespace
