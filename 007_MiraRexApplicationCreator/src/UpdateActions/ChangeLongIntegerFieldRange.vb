Imports MiraRex.ApplicationCreator.FieldTypes

Namespace UpdateActions

  ''' <summary>
  ''' Class for changing a long integer field range.
  ''' </summary>
  Public Class ChangeLongIntegerFieldRange
    Inherits ChangeFieldRangeBase(Of LongIntegerField, Long)
    ''' <param name="field">The long integer field whose range will be set.</param>
    ''' <param name="newMinValue">The new min value.</param>
    ''' <param name="newMaxValue">The new max value.</param>
    Public Sub New(field As LongIntegerField, newMinValue As Long, newMaxValue As Long)
      MyBase.New(field, newMinValue, newMaxValue)
      ' The field's definition takes the new range right away, when the action is constructed.
      Me.Field.SetRange(newMinValue, newMaxValue)
    End Sub
  End Class

  ''' <summary>
  ''' Class for changing a TimeSpanTick field range
  ''' </summary>
  Public Class ChangeTimeSpanTickFieldRange
    Inherits ChangeLongIntegerFieldRange
    ''' <param name="field">The TimeSpanTick field whose range will be set.</param>
    ''' <param name="newMinValue">The new min value.</param>
    ''' <param name="newMaxValue">The new max value.</param>
    Public Sub New(field As TimeSpanTickField, newMinValue As Long, newMaxValue As Long)
      ' A TimeSpanTickField goes through the long integer handling, so its range is given as raw
      ' Long values.
      MyBase.New(field, newMinValue, newMaxValue)
    End Sub
  End Class
End Namespace
