' Represents a duration or time of day stored as a tick count in a long integer column and exposed
' to generated code as TimeSpan or TimeSpan?. A precision setting (Minute, Second or Full) drives
' validation, SQL CHECK constraints, rounding, display trimming, the SQL text expression, the
' Office format string and which derived part fields are generated. Unless bounds are given,
' values range from zero to 23 hours 59 minutes. Parse turns user text into ticks, and FormatValue
' feeds those ticks back through TimeSpan formatting.
Imports System.Globalization

Namespace FieldTypes
Public Class TimeSpanTickField
    Inherits LongIntegerField
    Implements _
        IDataGateRichTyped(Of Long, TimeSpan), _
        IDataGateRichTyped(Of Long?, TimeSpan?)

#Region "Properties"

    Public Enum TimestampPrecision
        Minute
        Second
        Full
    End Enum

    ''' <summary>
    ''' Defaults to Minute; only the constructors that take a precision and the Precision setter
    ''' change it. The setter simply assigns and leaves existing values unchecked.
    ''' </summary>
    Private myPrecision As TimestampPrecision = TimestampPrecision.Minute

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
        ' The default maximum is 23:59:00 in ticks, 863,400,000,000, so a full day of
        ' 864,000,000,000 ticks is out of range.
        MyBase.New(name, isNullable, 0L, New TimeSpan(23, 59, 0).Ticks)
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal defaultValue As Long)
        MyBase.New(name, isNullable, 0L, New TimeSpan(23, 59, 0).Ticks, defaultValue)
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal precision As TimestampPrecision)
        MyBase.New(name, isNullable, 0L, New TimeSpan(23, 59, 0).Ticks)
        Me.myPrecision = precision
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal precision As TimestampPrecision, ByVal defaultValue As Long)
        MyBase.New(name, isNullable, 0L, New TimeSpan(23, 59, 0).Ticks, defaultValue)
        Me.myPrecision = precision
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal precision As TimestampPrecision, ByVal minValue As Long, ByVal maxValue As Long)
        MyBase.New(name, isNullable, minValue, maxValue)
        Me.myPrecision = precision
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal precision As TimestampPrecision, ByVal minValue As Long, ByVal maxValue As Long, ByVal defaultValue As Long)
        MyBase.New(name, isNullable, minValue, maxValue, defaultValue)
        Me.myPrecision = precision
    End Sub

    Public Property Precision() As TimestampPrecision
        Get
            Return Me.myPrecision
        End Get
        Set(ByVal value As TimestampPrecision)
            Me.myPrecision = value
        End Set
    End Property

#End Region

#Region "Value validation"

    Public Overloads Overrides Function GetValueErrorMessage(ByVal value As Object) As String
        Dim baseMessage As String

        baseMessage = MyBase.GetValueErrorMessage(value)
        ' The base checks run first. Then, for non-DBNull values, the tick count must be a whole
        ' multiple of the precision unit. For example, 90 seconds (900,000,000 ticks) leaves
        ' 300,000,000 against one minute and is rejected at Minute precision.
        If baseMessage.Length = 0 And Not Convert.IsDBNull(value) Then
            Dim internalRepresentation As Long

            internalRepresentation = CType(value, Long)
            Select Case Me.myPrecision
                Case TimestampPrecision.Full
                    ' Aucune restriction de précision sur full
                Case TimestampPrecision.Minute
                    If internalRepresentation Mod TimeSpan.TicksPerMinute <> 0 _
                    Then
                        Return "Das Feld " & Me.FriendlyName & " kann nur auf Minuten genau angegeben werden."
                    End If
                Case TimestampPrecision.Second
                    If internalRepresentation Mod TimeSpan.TicksPerSecond <> 0 _
                    Then
                        Return "Das Feld " & Me.FriendlyName & " kann nur auf Sekunden genau angegeben werden."
                    End If
            End Select
        End If
        Return baseMessage
    End Function

#End Region

#Region "Value normalization"

    ''' <summary>
    ''' Rounds to the nearest multiple of ticks, with halves going away from zero, by working on the
    ''' absolute value and reapplying the sign. For 90 s at minute precision, (900,000,000 +
    ''' 300,000,000) \ 600,000,000 = 2 minutes, and -90 s gives -2 minutes. Non-positive step sizes
    ''' throw.
    ''' </summary>
    Public Shared Function RoundToTicks(ByVal value As TimeSpan, ByVal ticks As Long) As TimeSpan
        Dim internalRepresentation As Long

        If ticks <= 0 Then Throw New ArgumentOutOfRangeException("ticks", "ticks must be greater than 0.")
        internalRepresentation = (Math.Abs(value.Ticks) + ticks \ 2) \ ticks * ticks * Math.Sign(value.Ticks)
        Return New TimeSpan(internalRepresentation)
    End Function

    ''' <summary>
    ''' Full returns the value untouched; the other precisions round rather than truncate, so 30
    ''' seconds becomes one minute while 29 seconds becomes zero.
    ''' </summary>
    Public Function RoundToPrecision(ByVal value As TimeSpan) As TimeSpan
        Select Case Me.myPrecision
            Case TimestampPrecision.Full
                Return value
            Case TimestampPrecision.Second
                Return RoundToTicks(value, TimeSpan.TicksPerSecond)
            Case TimestampPrecision.Minute
                Return RoundToTicks(value, TimeSpan.TicksPerMinute)
        End Select
    End Function

#End Region

#Region "Utility functions"

    Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder, ByVal serverFieldName As String)
        Dim ticksPerUnit As Long

        MyBase.AddSqlServerCheckExpression(conditionBuilder, serverFieldName)
        ' Emits a CHECK term requiring column % unit = 0, where the unit is 600000000 for minutes
        ' and 10000000 for seconds, with an IS NULL alternative on nullable columns. Full
        ' precision adds nothing beyond the base constraints.
        If Me.myPrecision <> TimestampPrecision.Full Then
            Select Case Me.myPrecision
                Case TimestampPrecision.Minute
                    ticksPerUnit = New TimeSpan(0, 1, 0).Ticks
                Case TimestampPrecision.Second
                    ticksPerUnit = New TimeSpan(0, 0, 1).Ticks
            End Select

            If Me.IsNullable = True Then
                conditionBuilder.AddExpression(String.Format("{0} IS NULL OR {0} % {1} = 0", _
                serverFieldName, ticksPerUnit))
            Else
                conditionBuilder.AddExpression(String.Format("{0} % {1} = 0", _
                serverFieldName, ticksPerUnit))
            End If
        End If
    End Sub

    Public Shared Function Parse(ByVal text As String) As Long
        Dim i As Integer
        Dim d As Double

        ' Tries the inputs in order. A bare integer below 24 means whole hours (7 gives 7:00). A
        ' larger integer is read as HHMM when its last two digits are below 60 (930 gives 9:30);
        ' otherwise it falls through to TimeSpan.Parse. A decimal number in the current culture
        ' means hours, so 1.5 gives 1:30 where the dot is the decimal separator.
        If Int32.TryParse(text, NumberStyles.None, Nothing, i) AndAlso i >= 0 Then
            If i < 24 Then
                Return New TimeSpan(i, 0, 0).Ticks
            ElseIf i Mod 100 < 60 Then
                Return New TimeSpan(i \ 100, i Mod 100, 0).Ticks
            End If
        ElseIf Double.TryParse(text, NumberStyles.AllowDecimalPoint, Nothing, d) AndAlso d >= 0 Then
            Return CLng(TimeSpan.TicksPerHour * d)
        End If
        ' A trailing colon gets a 0 appended so that 9: parses as 9:0; text that TimeSpan.Parse
        ' rejects throws.
        If text.EndsWith(":") Then text = text & "0"
        Return TimeSpan.Parse(text).Ticks
    End Function

    Public Overrides Function FormatValue(ByVal transaction As System.Data.IDbTransaction, ignoreArbitraryRestrictions As Boolean, ByVal value As Object) As String
        If value Is Nothing OrElse Convert.IsDBNull(value) Then
            Return String.Empty
        ElseIf TypeOf value Is TimeSpan Then
            Dim formattedValue As String

            formattedValue = Me.RoundToPrecision(DirectCast(value, TimeSpan)).ToString
            If Me.myPrecision <> TimestampPrecision.Full And _
            formattedValue.EndsWith(".000000") Then
                formattedValue = formattedValue.Substring(0, formattedValue.Length - 7)
            End If
            If Me.myPrecision = TimestampPrecision.Minute And _
            formattedValue.EndsWith(":00") Then
                formattedValue = formattedValue.Substring(0, formattedValue.Length - 3)
            End If
            Return formattedValue
        ElseIf TypeOf value Is String Then
            If DirectCast(value, String).Trim.Length = 0 Then
                Return String.Empty
            Else
                Return Me.FormatValue(transaction, ignoreArbitraryRestrictions, Parse(DirectCast(value, String)))
            End If
        Else
            Return Me.FormatValue(transaction, ignoreArbitraryRestrictions, TimeSpan.FromTicks(CLng(value)))
        End If
    End Function

    Public Overrides Function GetSqlToStringExpression(ByVal tableAliasToUse As String, ByVal nestingLevel As Integer, ByVal potentialGroupByExpressions As System.Collections.Specialized.StringCollection) As String
        Dim groupByCandidate As String

        groupByCandidate = tableAliasToUse & "." & GetAliasInFindView()
        If Not (potentialGroupByExpressions Is Nothing) AndAlso _
                Not potentialGroupByExpressions.Contains(groupByCandidate) Then
            potentialGroupByExpressions.Add(groupByCandidate)
        End If

        Dim result As String

        ' Builds H:MM text using TicksPerHour (36000000000), TicksPerMinute (600000000) and
        ' TicksPerSecond (10000000). For example, 54,000,000,000 ticks gives 1 and 30, hence 1:30.
        ' Hours are not wrapped at 24 and get no leading zero. Second and Full precision append
        ' :SS, and Full also appends a seven-digit fraction.
        result = "CONVERT(NVARCHAR(50), FLOOR({0} / 36000000000)) + N':' + " & _
        "RIGHT(N'0' + CONVERT(NVARCHAR(2), FLOOR(({0} % 36000000000) / 600000000)), 2)"
        If Me.Precision <> TimestampPrecision.Minute Then
            result = result & " + N':' + " & _
            "RIGHT(N'0' + CONVERT(NVARCHAR(2), FLOOR(({0} % 600000000) / 10000000)), 2)"
        End If
        If Me.Precision = TimestampPrecision.Full Then
            result = result & " + N'.' + " & _
            "RIGHT(N'000000' + CONVERT(NVARCHAR(7), {0} % 10000000), 7)"
        End If
        Return String.Format(Globalization.CultureInfo.InvariantCulture, _
        result, tableAliasToUse & "." & GetAliasInFindView)
    End Function

    Public Overrides Function GetHumanReadableValueExpression(ByVal tableAliasToUse As String, ByVal potentialGroupByExpressions As System.Collections.Specialized.StringCollection) As String
        ' Divides by TicksPerDay (864000000000) in floating point, giving the duration in days,
        ' the unit that the [h]:mm Office formats interpret.
        Return tableAliasToUse & "." & GetAliasInFindView & " / 864000000000.0"
    End Function

    Public Overrides ReadOnly Property MicrosoftOfficeFormatString() As String
        Get
            If Me.myPrecision = TimestampPrecision.Minute Then
                Return "[h]:mm"
            Else
                Return "[h]:mm:ss"
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property IsValueHumanReadable() As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overrides ReadOnly Property DataGateRichTypeFullName(ByVal nullable As Boolean) As String
        Get
            If nullable Then
                Return "System.TimeSpan?"
            Else
                Return "System.TimeSpan"
            End If
        End Get
    End Property

    ''' <summary>
    ''' These conversions copy the tick count unchanged, and the nullable pair maps a missing value
    ''' to Nothing in both directions.
    ''' </summary>
    Public Function ConvertToPoor(ByVal value As TimeSpan) As Long Implements IDataGateRichTyped(Of Long, System.TimeSpan).ConvertToPoor
        Return value.Ticks
    End Function

    Public Function ConvertToRich(ByVal value As Long) As TimeSpan Implements IDataGateRichTyped(Of Long, System.TimeSpan).ConvertToRich
        Return New TimeSpan(value)
    End Function

    Function ConvertToPoor(ByVal value As TimeSpan?) As Long? Implements IDataGateRichTyped(Of Long?, TimeSpan?).ConvertToPoor
        If value.HasValue Then
            Return value.Value.Ticks
        Else
            Return Nothing
        End If
    End Function

    Function ConvertToRich(ByVal value As Long?) As TimeSpan? Implements IDataGateRichTyped(Of Long?, TimeSpan?).ConvertToRich
        If value.HasValue Then
            Return New TimeSpan(value.Value)
        Else
            Return Nothing
        End If
    End Function

#End Region

    Public Overrides Function DataGateGetFieldPropertyXmlCommentText(ByVal namedObjectToUse As INamedObject) As String
        Return MyBase.DataGateGetFieldPropertyXmlCommentText(namedObjectToUse) & " " & _
        "Precision is " & Me.Precision.ToString() & "."
    End Function

    Public Overrides Sub AutoCreateSupplementalFields(ByVal args As AutoCreateSupplementalFieldsArgs)
        If args Is Nothing Then Throw New ArgumentNullException("args")
        MyBase.AutoCreateSupplementalFields(args)

        ' A days field is added only when MaxValue reaches a full day, so with the default 23:59
        ' maximum it is omitted. Its upper bound is the whole number of days in MaxValue.
        If Me.MaxValue >= TimeSpan.TicksPerDay Then
            args.AddDefinition(New LongIntegerField( _
            Me.Name & "AutoDays", Me.IsNullable, 0, Me.MaxValue \ TimeSpan.TicksPerDay) With {.FriendlyName = Me.FriendlyName & " - Tage"}, _
            "CONVERT(BIGINT, FLOOR({0} / {1:0}))", _
            Me.Name, TimeSpan.TicksPerDay)
        End If

        ' The hour is reduced modulo 24 and the minute and second modulo 60, so these fields hold
        ' the clock parts. Each SQL template receives the column as {0} and the tick unit as {1}.
        args.AddDefinition(New HourField( _
        Me.Name & "AutoHour", Me.IsNullable) With {.FriendlyName = Me.FriendlyName & " - Stunde"}, _
        "CONVERT(INTEGER, FLOOR({0} / {1:0})) % 24", _
        Me.Name, TimeSpan.TicksPerHour)

        args.AddDefinition(New MinuteOrSecondField( _
        Me.Name & "AutoMinute", Me.IsNullable) With {.FriendlyName = Me.FriendlyName & " - Minute"}, _
        "CONVERT(INTEGER, FLOOR({0} / {1:0})) % 60", _
        Me.Name, TimeSpan.TicksPerMinute)

        ' Seconds fields exist only for Second and Full, which are declared after Minute in
        ' TimestampPrecision and so compare greater.
        If Me.myPrecision >= TimestampPrecision.Second Then
            args.AddDefinition(New MinuteOrSecondField( _
            Me.Name & "AutoSecond", Me.IsNullable) With {.FriendlyName = Me.FriendlyName & " - Sekunde"}, _
            "CONVERT(INTEGER, FLOOR({0} / {1:0})) % 60", _
            Me.Name, TimeSpan.TicksPerSecond)
        End If

        ' Total fields give the whole duration as a float in the given unit, bounded above by
        ' MaxValue in that unit; for the default maximum the days bound is 863,400,000,000 /
        ' 864,000,000,000, about 0.9993.
        args.AddDefinition(New FloatField( _
        Me.Name & "AutoTotalDays", Me.IsNullable, 0, Me.MaxValue / TimeSpan.TicksPerDay) With {.FriendlyName = Me.FriendlyName & " - Tage gesamt"}, _
        "CONVERT(FLOAT, {0}) / {1:0}", _
        Me.Name, TimeSpan.TicksPerDay)

        args.AddDefinition(New FloatField( _
        Me.Name & "AutoTotalHours", Me.IsNullable, 0, Me.MaxValue / TimeSpan.TicksPerHour) With {.FriendlyName = Me.FriendlyName & " - Stunden gesamt"}, _
        "CONVERT(FLOAT, {0}) / {1:0}", _
        Me.Name, TimeSpan.TicksPerHour)

        args.AddDefinition(New FloatField( _
        Me.Name & "AutoTotalMinutes", Me.IsNullable, 0, Me.MaxValue / TimeSpan.TicksPerMinute) With {.FriendlyName = Me.FriendlyName & " - Minuten gesamt"}, _
        "CONVERT(FLOAT, {0}) / {1:0}", _
        Me.Name, TimeSpan.TicksPerMinute)

        If Me.myPrecision >= TimestampPrecision.Second Then
            args.AddDefinition(New FloatField( _
            Me.Name & "AutoTotalSeconds", Me.IsNullable, 0, Me.MaxValue / TimeSpan.TicksPerSecond) With {.FriendlyName = Me.FriendlyName & " - Sekunden gesamt"}, _
            "CONVERT(FLOAT, {0}) / {1:0}", _
            Me.Name, TimeSpan.TicksPerSecond)
        End If
    End Sub

End Class
End Namespace
