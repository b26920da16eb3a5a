Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.Utilities.Exceptions


Namespace FieldBasedBusinessRuleTypes

#Region "ComputePausedDateTimeDuration"

    ''' <summary>
    ''' Result in ticks of toValue - fromValue, with the pause fields handled by the base class.
    ''' </summary>
    <Serializable()>
    Public Class ComputePausedDateTimeDuration
        Inherits ComputePausedDurationBase(Of DateTimeField, DateTime)

        ''' <summary>
        ''' Creates a new instance of this class.
        ''' </summary>
        ''' <param name="fromField">The Field whose values store the beginning of the computation interval.</param>
        ''' <param name="toField">The Field whose values store the end of the computation interval.</param>
        ''' <param name="resultField">The fied that stores the result of the calculation.</param>
        ''' <param name="disableResultFieldIfComputable">If True, the <paramref name="resultField" /> will be made read-only if actually computed.</param>
        ''' <param name="clearResultFieldIfNotComputable">If True, the <paramref name="resultField" /> will be cleared if not computed.</param>
        ''' <param name="pauseFields">The fields that store the pauses that must be compensated.</param>
        Public Sub New(fromField As DateTimeField, toField As DateTimeField, _
                       resultField As TimeSpanTickField, _
                       disableResultFieldIfComputable As Boolean, _
                       clearResultFieldIfNotComputable As Boolean, _
                       ParamArray pauseFields() As TimeSpanTickField)
            MyBase.New(fromField, toField, resultField, disableResultFieldIfComputable, clearResultFieldIfNotComputable, pauseFields)
        End Sub

#Region "ComputePausedDurationBase"

        ''' <summary>
        ''' Tests if the <see cref="FromField" /> value is not greater than the <see cref="ToField" /> value and performs the calculation.
        ''' </summary>
        ''' <param name="fromValue">The stored value of the <see cref="FromField" />.</param>
        ''' <param name="toValue">The stored value of the <see cref="ToField" />.</param>
        ''' <returns>The result of the calculation <paramref name="toValue" /> - <paramref name="fromValue" />.</returns>
        Protected Overrides Function GetDuration(fromValue As DateTime, toValue As DateTime) As Long

            ' When toValue is earlier than fromValue, this result is negative. Example: 08:00 to
            ' 17:30 on the same day gives 9.5 h = 342,000,000,000 ticks.
            Return (toValue - fromValue).Ticks

        End Function

#End Region

    End Class


#End Region

#Region "ComputePausedTimeSpanTickDuration"

    ''' <summary>
    ''' From and to hold times of day in ticks. A span over midnight wraps by one day: 22:00 to
    ''' 06:00 gives 6 h - 22 h + 24 h = 8 h = 288,000,000,000 ticks. Equal values give 0, not a full
    ''' day.
    ''' </summary>
    <Serializable()>
    Public Class ComputePausedTimeSpanTickDuration
        Inherits ComputePausedDurationBase(Of TimeSpanTickField, Long)

        ''' <summary>
        ''' Creates a new instance of this class.
        ''' </summary>
        ''' <param name="fromField">The Field whose values store the beginning of the computation interval.</param>
        ''' <param name="toField">The Field whose values store the end of the computation interval.</param>
        ''' <param name="resultField">The fied that stores the result of the calculation.</param>
        ''' <param name="disableResultFieldIfComputable">If True, the <paramref name="resultField" /> will be made read-only if actually computed.</param>
        ''' <param name="clearResultFieldIfNotComputable">If True, the <paramref name="resultField" /> will be cleared if not computed.</param>
        ''' <param name="pauseFields">The fields that store the pauses that must be compensated.</param>
        Public Sub New(fromField As TimeSpanTickField, toField As TimeSpanTickField, _
                       resultField As TimeSpanTickField, _
                       disableResultFieldIfComputable As Boolean, _
                       clearResultFieldIfNotComputable As Boolean, _
                       ParamArray pauseFields() As TimeSpanTickField)

            MyBase.New(fromField, toField, resultField, disableResultFieldIfComputable, clearResultFieldIfNotComputable, pauseFields)

        End Sub

#Region "ComputePausedDurationBase"

        ''' <summary>
        ''' Tests if the <see cref="FromField" /> value is not greater than the <see cref="ToField" /> value and performs the calculation.
        ''' </summary>
        ''' <param name="fromValue">The stored value of the <see cref="FromField" />.</param>
        ''' <param name="toValue">The stored value of the <see cref="ToField" />.</param>
        ''' <returns>The result of the calculation <paramref name="toValue" /> - <paramref name="fromValue" />.</returns>
        Protected Overrides Function GetDuration(fromValue As Long, toValue As Long) As Long
            ' Ticks are written mod 1 day
            If fromValue > toValue Then
                ' If negative, add 1 day
                Return toValue - fromValue + TimeSpan.TicksPerDay
            Else
                ' If positive, calculate deltas
                Return toValue - fromValue
            End If
        End Function

#End Region

    End Class

#End Region

End Namespace
