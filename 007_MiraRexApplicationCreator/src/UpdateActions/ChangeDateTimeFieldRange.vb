Imports MiraRex.ApplicationCreator.FieldTypes

Namespace UpdateActions

  ''' <summary>
  ''' Class for changing the range of a datetime field.
  ''' </summary>
  Public Class ChangeDateTimeFieldRange
    Inherits ChangeFieldRangeBase(Of DateTimeField, Date)
    ''' <param name="field">The datetime field whose range will be set.</param>
    ''' <param name="newMinValue">The new min value.</param>
    ''' <param name="newMaxValue">The new max value.</param>
    Public Sub New(field As DateTimeField, newMinValue As Date, newMaxValue As Date)
      MyBase.New(field, newMinValue, newMaxValue)
      ' The field's definition takes the new range right away, when the action is constructed.
      Me.Field.SetRange(newMinValue, newMaxValue)
    End Sub
  End Class
End Namespace
