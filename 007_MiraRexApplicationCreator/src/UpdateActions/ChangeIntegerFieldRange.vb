Imports MiraRex.ApplicationCreator.FieldTypes

Namespace UpdateActions

  ''' <summary>
  ''' class for changing a integer field range.
  ''' </summary>
  Public Class ChangeIntegerFieldRange
    Inherits ChangeFieldRangeBase(Of IntegerField, Integer)
    ''' <param name="field">The integer field whose range will be set.</param>
    ''' <param name="newMinValue">The new min value.</param>
    ''' <param name="newMaxValue">The new max value.</param>
    Public Sub New(field As IntegerField, newMinValue As Integer, newMaxValue As Integer)
      MyBase.New(field, newMinValue, newMaxValue)
      ' The field's definition takes the new range right away, when the action is constructed.
      Me.Field.SetRange(newMinValue, newMaxValue)
    End Sub
  End Class
End Namespace
