' Stores a duration or time of day as a Long count of 100-nanosecond ticks, by default from 0 to
' 23:59. The precision (minute, second or full ticks) drives validation, display rounding, SQL
' check constraints, the SQL text expression, and which supplemental parts are derived. Parse
' turns typed text into ticks, and FormatValue turns ticks, TimeSpans or text back into display
' text. The ConvertToPoor and ConvertToRich pairs map between stored ticks and TimeSpan, with
' Nothing kept as Nothing in the nullable forms.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Imports System.Globalization

Namespace FieldTypes


Public Class TimeSpanTickField
	Inherits LongIntegerField
	Implements IDataGateRichTyped(Of Long, System.TimeSpan), IDataGateRichTyped(Of Long?, System.TimeSpan?)

	Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
		' The upper bound 23:59 is 863,400,000,000 ticks; the precision stays Minute unless a
		' constructor sets it.
		MyBase.New(name, isNullable, 0, New TimeSpan(23, 59, 0).Ticks)
	End Sub

	Public Sub New(ByVal name As String, ByVal isNullable As Boolean, _
		ByVal defaultValue As Long)
		MyBase.New(name, isNullable, 0, New TimeSpan(23, 59, 0).Ticks, _
			defaultValue)
	End Sub

	Public Sub New(ByVal name As String, ByVal isNullable As Boolean, _
		ByVal precision As TimestampPrecision)
		MyBase.New(name, isNullable, 0, New TimeSpan(23, 59, 0).Ticks)
		Me.myPrecision = precision
	End Sub

	Public Sub New(ByVal name As String, ByVal isNullable As Boolean, _
		ByVal precision As TimestampPrecision, ByVal defaultValue As Long)
		MyBase.New(name, isNullable, 0, New TimeSpan(23, 59, 0).Ticks, defaultValue)
		Me.myPrecision = precision
	End Sub

	Public Sub New(ByVal name As String, ByVal isNullable As Boolean, _
		ByVal precision As TimestampPrecision, ByVal minValue As Long, ByVal maxValue As Long)
		MyBase.New(name, isNullable, minValue, maxValue)
		Me.myPrecision = precision
	End Sub

	Public Sub New(ByVal name As String, ByVal isNullable As Boolean, _
		ByVal precision As TimestampPrecision, ByVal minValue As Long, _
		ByVal maxValue As Long, ByVal defaultValue As Long)
		MyBase.New(name, isNullable, minValue, maxValue, defaultValue)
		Me.myPrecision = precision
	End Sub

	Public Enum TimestampPrecision
		[Minute]
		[Second]
		[Full]
	End Enum

	Private myPrecision As TimestampPrecision = TimestampPrecision.Minute
	Public Property Precision() As TimestampPrecision
		Get
			Return Me.myPrecision
		End Get
		Set(ByVal value As TimestampPrecision)
			Me.myPrecision = value
		End Set
	End Property

	Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
		Dim errorMessage As String = MyBase.GetValueErrorMessage(value)
		' Runs only when the base found no error and the value is not DBNull. One minute is
		' 600,000,000 ticks and one second 10,000,000, so 9:30:15 (342,150,000,000 ticks) fails
		' Minute precision but passes Second.
		If errorMessage.Length = 0 And Not Convert.IsDBNull(value) Then
			Dim intValue As Long = CLng(value)
			Select Case Me.myPrecision
				Case TimestampPrecision.Minute
					If intValue Mod 600000000 <> 0 Then
						Return "Das Feld " & Me.FriendlyName & _
							" kann nur auf Minuten genau angegeben werden."
					End If
				Case TimestampPrecision.Second
					If intValue Mod 10000000 <> 0 Then
						Return "Das Feld " & Me.FriendlyName & _
							" kann nur auf Sekunden genau angegeben werden."
					End If
				Case TimestampPrecision.Full
					' We have to accept everything.
			End Select
		End If
		Return errorMessage
	End Function

	Public Shared Function RoundToTicks(ByVal value As TimeSpan, _
		ByVal ticks As Long) As TimeSpan
		If ticks <= 0 Then
			Throw New ArgumentOutOfRangeException("ticks", _
				"ticks must be greater than 0.")
		End If
		' Rounds the magnitude half away from zero to a multiple of ticks, then restores the sign.
		' For example, 90 s (900,000,000 ticks) with one minute gives (900,000,000 + 300,000,000)
		' \ 600,000,000 = 2, so 2 minutes; -90 s gives -2 minutes.
		Dim result As New TimeSpan( _
			(((Math.Abs(value.Ticks) + ticks \ 2) \ ticks) * ticks) * Math.Sign(value.Ticks))
		Return result
	End Function

	Public Function RoundToPrecision(ByVal value As TimeSpan) As TimeSpan
		Select Case Me.myPrecision
			Case TimestampPrecision.Full
				Return value
			Case TimestampPrecision.Second
				Return TimeSpanTickField.RoundToTicks(value, 10000000)
			' Minute falls to Case Else and rounds to whole minutes.
			Case Else
				Return TimeSpanTickField.RoundToTicks(value, 600000000)
		End Select
	End Function

	Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder, ByVal serverFieldName As String)
		MyBase.AddSqlServerCheckExpression(conditionBuilder, serverFieldName)
		' Full precision adds no constraint. Otherwise the modulo divisor matches
		' GetValueErrorMessage, and nullable columns let NULL pass.
		If Me.myPrecision = TimestampPrecision.Full Then Return
		Dim multiplier As Long
		Select Case Me.myPrecision
			Case TimestampPrecision.Minute
				multiplier = 600000000
			Case TimestampPrecision.Second
				multiplier = 10000000
		End Select
		If Me.IsNullable Then
			conditionBuilder.AddExpression(String.Format("{0} IS NULL OR {0} % {1} = 0", _
				serverFieldName, multiplier))
		Else
			conditionBuilder.AddExpression(String.Format("{0} % {1} = 0", _
				serverFieldName, multiplier))
		End If
	End Sub

	Public Shared Function Parse(ByVal text As String) As Long
		Dim integerText As Integer
		' Handles whole-number text with no sign or separators. Below 24 it is hours, so "9" gives
		' 9:00. Otherwise the last two digits are minutes when under 60, so "930" gives 9:30 and
		' "2400" gives 24:00. Numbers such as "975" fall through to TimeSpan.Parse.
		If Integer.TryParse(text, NumberStyles.None, Nothing, _
			integerText) AndAlso integerText >= 0 Then
			If integerText < 24 Then
				Return (New TimeSpan(integerText, 0, 0)).Ticks
			ElseIf integerText Mod 100 < 60 Then
				Return (New TimeSpan(integerText \ 100, integerText Mod 100, 0)).Ticks
			End If
			' Else we don't accept the value as a valid time and try to interpret it as
			' a locale specific string.
		Else
			Dim doubleText As Double
			' Text that is not a whole number may be decimal hours in the current culture; 1.5
			' hours gives 1.5 × 36,000,000,000 = 54,000,000,000 ticks, which is 1:30.
			If Double.TryParse(text, NumberStyles.AllowDecimalPoint, Nothing, _
				doubleText) AndAlso doubleText >= 0 Then
				Return CLng(36000000000.0 * doubleText)
			End If
		End If
		' A trailing colon, as in "9:", gets a zero appended, giving "9:0" for TimeSpan.Parse;
		' text that TimeSpan.Parse cannot read makes it throw.
		If text.EndsWith(":") Then text &= "0"
		Return TimeSpan.Parse(text).Ticks
	End Function

	Public Overrides Function FormatValue(ByVal transaction As IDbTransaction, _
		ByVal ignoreArbitraryRestrictions As Boolean, _
		ByVal value As Object) As String
		If value Is Nothing OrElse Convert.IsDBNull(value) Then
			Return String.Empty
		ElseIf TypeOf value Is TimeSpan Then
			' A TimeSpan is rounded to the precision before formatting. For Minute the trailing
			' ":00" seconds are cut, so 9:30 shows as "09:30".
			Dim result As String = _
				Me.RoundToPrecision(DirectCast(value, TimeSpan)).ToString()
			If Me.myPrecision <> TimestampPrecision.Full And _
				result.EndsWith(".000000") Then
				result = result.Substring(0, result.Length - 7)
			End If
			If Me.myPrecision = TimestampPrecision.Minute And _
				result.EndsWith(":00") Then
				result = result.Substring(0, result.Length - 3)
			End If
			Return result
		ElseIf TypeOf value Is String Then
			' Blank text gives an empty string. Other text is parsed to ticks, and the Long result
			' re-enters this method through the last branch as a TimeSpan.
			If CStr(value).Trim().Length = 0 Then
				Return String.Empty
			Else
				Return Me.FormatValue(transaction, _
					ignoreArbitraryRestrictions, TimeSpanTickField.Parse(CStr(value)))
			End If
		Else
			' Any other value is converted with CLng and treated as ticks.
			Return Me.FormatValue(transaction, ignoreArbitraryRestrictions, _
				TimeSpan.FromTicks(CLng(value)))
		End If
	End Function

	Public Overrides Function GetSqlToStringExpression(ByVal tableAliasToUse As String, ByVal nestingLevel As Integer, ByVal potentialGroupByExpressions As System.Collections.Specialized.StringCollection) As String
		Dim potential As String = tableAliasToUse & "." & Me.GetAliasInFindView()
		If Not potentialGroupByExpressions Is Nothing AndAlso _
			Not potentialGroupByExpressions.Contains(potential) Then
			potentialGroupByExpressions.Add(potential)
		End If
		' Builds hours:minutes from ticks, so 342,000,000,000 gives "9:30". Hours are not
		' zero-padded and may exceed 23, while minutes are padded to two digits. Second precision
		' appends :ss, and Full also appends a seven-digit tick fraction.
		Dim resultFormat As String = _
			"CONVERT(NVARCHAR(50), FLOOR({0} / 36000000000)) + " & _
			"N':' + RIGHT(N'0' + CONVERT(NVARCHAR(2), " & _
				"FLOOR(({0} % 36000000000) / 600000000)), 2)"
		If Me.Precision > TimestampPrecision.Minute Then
			resultFormat &= " + N':' + RIGHT(N'0' + CONVERT(NVARCHAR(2), " & _
				"FLOOR(({0} % 600000000) / 10000000)), 2)"
		End If
		If Me.Precision = TimestampPrecision.Full Then
			resultFormat &= " + N'.' + RIGHT(N'000000' + " & _
				"CONVERT(NVARCHAR(7), {0} % 10000000), 7)"
		End If
		Return String.Format(CultureInfo.InvariantCulture, _
			resultFormat, tableAliasToUse & "." & Me.GetAliasInFindView())
	End Function

	Public Overrides Function GetHumanReadableValueExpression(ByVal tableAliasToUse As String, ByVal potentialGroupByExpressions As System.Collections.Specialized.StringCollection) As String
		' Dividing by 864,000,000,000 ticks per day gives the value as a fraction of a day, so
		' 12:00 gives 0.5, the form that Office time formats use.
		Return tableAliasToUse & "." & Me.GetAliasInFindView() & " / 864000000000.0"
	End Function

	Public Overrides ReadOnly Property MicrosoftOfficeFormatString() As String
		Get
			If Me.Precision = TimestampPrecision.Minute Then
				' The [h] pattern lets hours run past 24 instead of wrapping.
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

	Public Function ConvertToPoor(ByVal value As TimeSpan) As Long Implements IDataGateRichTyped(Of Long, TimeSpan).ConvertToPoor
		' Stored values are the TimeSpan's ticks, so conversion in both directions is exact.
		Return value.Ticks
	End Function

	Public Function ConvertToRich(ByVal value As Long) As TimeSpan Implements IDataGateRichTyped(Of Long, TimeSpan).ConvertToRich
		Return New TimeSpan(value)
	End Function

	Public Function ConvertToPoor(ByVal value As TimeSpan?) As Long? Implements IDataGateRichTyped(Of Long?, TimeSpan?).ConvertToPoor
		' Nothing maps to Nothing in both directions.
		If value.HasValue Then
			Return value.Value.Ticks
		Else
			Return Nothing
		End If
	End Function

	Public Function ConvertToRich(ByVal value As Long?) As TimeSpan? Implements IDataGateRichTyped(Of Long?, TimeSpan?).ConvertToRich
		If value.HasValue Then
			Return New TimeSpan(value.Value)
		Else
			Return Nothing
		End If
	End Function

	Public Overrides Function DataGateGetFieldPropertyXmlCommentText(ByVal namedObjectToUse As INamedObject) As String
		Return String.Concat(MyBase.DataGateGetFieldPropertyXmlCommentText(namedObjectToUse), _
			" Precision is ", Me.Precision.ToString(), ".")
	End Function

	Public Overrides Sub AutoCreateSupplementalFields( _
		ByVal args As AutoCreateSupplementalFieldsArgs)

		If args Is Nothing Then Throw New ArgumentNullException("args")
		MyBase.AutoCreateSupplementalFields(args)
		' Create additional
		If Me.MaxValue >= TimeSpan.TicksPerDay Then
			args.AddDefinition( _
				New LongIntegerField(Me.Name & "AutoDays", Me.IsNullable, 0, _
				Me.MaxValue \ TimeSpan.TicksPerDay) _
				With {.FriendlyName = Me.FriendlyName & " - Tage"}, _
				"CONVERT(BIGINT, FLOOR({0} / {1:0}))", Me.Name, TimeSpan.TicksPerDay)
		End If
		' The hour and minute parts divide by ticks per hour and per minute, then wrap with % 24
		' and % 60; for example, 342,150,000,000 ticks give hour 9 and minute 30.
		args.AddDefinition( _
			New HourField(Me.Name & "AutoHour", Me.IsNullable) _
			With {.FriendlyName = Me.FriendlyName & " - Stunde"}, _
			"CONVERT(INTEGER, FLOOR({0} / {1:0})) % 24", Me.Name, TimeSpan.TicksPerHour)
		args.AddDefinition( _
			New MinuteOrSecondField(Me.Name & "AutoMinute", Me.IsNullable) _
			With {.FriendlyName = Me.FriendlyName & " - Minute"}, _
			"CONVERT(INTEGER, FLOOR({0} / {1:0})) % 60", Me.Name, TimeSpan.TicksPerMinute)
		' Second-based fields, both the part and the total, are added only for Second or Full
		' precision, relying on the enum order Minute < Second < Full.
		If Me.Precision >= TimestampPrecision.Second Then
			args.AddDefinition( _
				New MinuteOrSecondField(Me.Name & "AutoSecond", Me.IsNullable) _
				With {.FriendlyName = Me.FriendlyName & " - Sekunde"}, _
				"CONVERT(INTEGER, FLOOR({0} / {1:0})) % 60", Me.Name, TimeSpan.TicksPerSecond)
		End If
		' Total fields are floating-point, with upper bounds derived from MaxValue. For example,
		' the default 23:59 gives about 0.9993 days, 23.98 hours and 1439 minutes.
		args.AddDefinition( _
			New FloatField(Me.Name & "AutoTotalDays", Me.IsNullable, 0, _
			Me.MaxValue / TimeSpan.TicksPerDay) _
			With {.FriendlyName = Me.FriendlyName & " - Tage gesamt"}, _
			"CONVERT(FLOAT, {0}) / {1:0}", Me.Name, TimeSpan.TicksPerDay)
		args.AddDefinition( _
			New FloatField(Me.Name & "AutoTotalHours", Me.IsNullable, 0, _
			Me.MaxValue / TimeSpan.TicksPerHour) _
			With {.FriendlyName = Me.FriendlyName & " - Stunden gesamt"}, _
			"CONVERT(FLOAT, {0}) / {1:0}", Me.Name, TimeSpan.TicksPerHour)
		args.AddDefinition( _
			New FloatField(Me.Name & "AutoTotalMinutes", Me.IsNullable, 0, _
			Me.MaxValue / TimeSpan.TicksPerMinute) _
			With {.FriendlyName = Me.FriendlyName & " - Minuten gesamt"}, _
			"CONVERT(FLOAT, {0}) / {1:0}", Me.Name, TimeSpan.TicksPerMinute)
		If Me.Precision >= TimestampPrecision.Second Then
			args.AddDefinition( _
				New FloatField(Me.Name & "AutoTotalSeconds", Me.IsNullable, 0, _
				Me.MaxValue / TimeSpan.TicksPerSecond) _
				With {.FriendlyName = Me.FriendlyName & " - Sekunden gesamt"}, _
				"CONVERT(FLOAT, {0}) / {1:0}", Me.Name, TimeSpan.TicksPerSecond)
		End If
	End Sub
End Class

End Namespace
