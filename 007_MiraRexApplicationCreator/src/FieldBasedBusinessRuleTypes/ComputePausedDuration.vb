' Two ComputePausedDurationBase specializations that differ only in how the span from the from
' value to the to value becomes a tick count: one for DateTimeField pairs, one for time-of-day
' TimeSpanTickField pairs. Each constructor passes its fields and both flags unchanged to the
' base.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace FieldBasedBusinessRuleTypes

    Public Class ComputePausedDateTimeDuration
        Inherits ComputePausedDurationBase(Of DateTimeField, Date)

        Public Sub New(ByVal fromField As DateTimeField, ByVal toField As DateTimeField, ByVal resultField As TimeSpanTickField,
                       ByVal disableResultFieldIfComputable As Boolean, ByVal clearResultFieldIfNotComputable As Boolean,
                       ByVal ParamArray pauseFields() As TimeSpanTickField)
            MyBase.New(fromField, toField,
                       resultField, disableResultFieldIfComputable, clearResultFieldIfNotComputable,
                       pauseFields)
        End Sub

        Protected Overrides Function GetDuration(ByVal fromValue As Date, ByVal toValue As Date) As Long
            ' Subtracting dates yields a TimeSpan, whose Ticks are negative when toValue precedes
            ' fromValue, with no wrapping.
            Return (toValue - fromValue).Ticks
        End Function

    End Class

    Public Class ComputePausedTimeSpanTickDuration
        Inherits ComputePausedDurationBase(Of TimeSpanTickField, Long)

        Public Sub New(ByVal fromField As TimeSpanTickField, ByVal toField As TimeSpanTickField, ByVal resultField As TimeSpanTickField,
                       ByVal disableResultFieldIfComputable As Boolean, ByVal clearResultFieldIfNotComputable As Boolean,
                       ByVal ParamArray pauseFields() As TimeSpanTickField)
            MyBase.New(fromField, toField,
                       resultField, disableResultFieldIfComputable, clearResultFieldIfNotComputable,
                       pauseFields)
        End Sub

        Protected Overrides Function GetDuration(ByVal fromValue As Long, ByVal toValue As Long) As Long
            ' A from value above the to value is read as crossing midnight, so one day is added.
            ' From 22:00 to 02:00 gives 2h - 22h + 24h = 4h in ticks. Equal values give 0, not a
            ' full day.
            If fromValue > toValue Then Return (toValue - fromValue + TimeSpan.TicksPerDay)
            Return (toValue - fromValue)
        End Function

    End Class

End Namespace
