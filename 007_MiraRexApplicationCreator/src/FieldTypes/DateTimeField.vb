' Models a DATETIME column whose values are cut to one of three precisions (date only, date with
' hour and minute, or full time) and kept between a minimum and a maximum. The usage value drives
' the rest of the class. TrimToUsage normalises the bounds and the default, DetermineFormatString
' picks the display format, validation and SQL check constraints reject finer values, and
' supplemental date and time part fields are derived from it. SetRange is the one path that stores
' bounds, so changing the bounds or the usage re-trims them and drops a default that no longer
' fits.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

Namespace FieldTypes


Public Class DateTimeField
	Inherits RangeValidatingField

	Public Enum DateTimeUsage
		DateOnly
		DateAndHourMinute
		DateAndTime
	End Enum

	''' <summary>
	''' Picks a .NET standard format string: "d" for a short date, "f" for a long date with short
	''' time, and "G" for a general date with long time.
	''' </summary>
	Private Sub DetermineFormatString()
		Select Case myUsage
			Case DateTimeField.DateTimeUsage.DateOnly
				Me.FormatString = "d"
			Case DateTimeField.DateTimeUsage.DateAndHourMinute
				Me.FormatString = "f"
			Case DateTimeField.DateTimeUsage.DateAndTime
				Me.FormatString = "G"
		End Select
	End Sub

	''' <summary>
	''' Drops the parts finer than the usage allows. For example, 2020-05-01 14:30:45 becomes
	''' 2020-05-01 00:00:00 for DateOnly and 2020-05-01 14:30:00 for DateAndHourMinute.
	''' </summary>
	Public Function TrimToUsage(ByVal value As DateTime) As DateTime
		Select Case myUsage
			Case DateTimeField.DateTimeUsage.DateOnly
				Return value.Date
			Case DateTimeField.DateTimeUsage.DateAndHourMinute
				Return New DateTime(value.Year, value.Month, value.Day, value.Hour, value.Minute, 0)
			Case DateTimeField.DateTimeUsage.DateAndTime
				Return value
		End Select
	End Function

	Public Sub SetRange(ByVal minValue As DateTime, ByVal maxValue As DateTime)
		' Equal bounds are rejected too, and the check runs on the untrimmed values.
		If minValue >= maxValue Then
			Throw New ArgumentException("minValue muss kleiner als maxValue sein.")
		End If
		MyBase.MinObject = Me.TrimToUsage(minValue)
		MyBase.MaxObject = Me.TrimToUsage(maxValue)
		' A default outside the new range is removed; one inside is assigned to itself so that the
		' setter trims it under the current usage.
		If Me.HasDefault Then
			If Me.DefaultValue < Me.MinValue Or Me.DefaultValue > Me.MaxValue Then
				Me.RemoveDefaultValue()
			Else
				Me.DefaultValue = Me.DefaultValue
			End If
		End If
	End Sub

	Public Property DefaultValue() As DateTime
		Get
			If Me.HasDefault Then
				Return Me.TrimToUsage(CType(Me.UntypedDefaultValue, DateTime))
			Else
				' Without a default, DateTime.MinValue is returned, so HasDefault, not this value,
				' tells whether a default exists.
				Return DateTime.MinValue
			End If
		End Get
		Set(ByVal value As DateTime)
			Me.UntypedDefaultValue = Me.TrimToUsage(value)
		End Set
	End Property

	Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
		MyBase.New(name, isNullable)
		' Without explicit bounds the range is 1900-01-01 to 2099-12-31, and the usage stays
		' DateOnly.
		Me.SetRange(New Date(1900, 1, 1), New Date(2099, 12, 31))
		Me.DetermineFormatString()
	End Sub

	Public Sub New(ByVal name As String, ByVal isNullable As Boolean, _
		ByVal minValue As DateTime, ByVal maxValue As DateTime)
		MyBase.New(name, isNullable)
		Me.SetRange(minValue, maxValue)
		Me.DetermineFormatString()
	End Sub

	Public Sub New(ByVal name As String, ByVal isNullable As Boolean, _
		ByVal minValue As DateTime, ByVal maxValue As DateTime, _
		ByVal defaultValue As DateTime)
		MyBase.New(name, isNullable)
		Me.SetRange(minValue, maxValue)
		' The default is assigned after SetRange; the setter only trims it and does not check it
		' against the range.
		Me.DefaultValue = defaultValue
		Me.DetermineFormatString()
	End Sub

	Public Sub New(ByVal name As String, ByVal isNullable As Boolean, _
		ByVal usage As DateTimeUsage)
		MyBase.New(name, isNullable)
		' The range is set here while the usage is still DateOnly; the default bounds are midnight
		' dates, so trimming leaves them unchanged.
		Me.SetRange(New Date(1900, 1, 1), New Date(2099, 12, 31))
		Me.myUsage = usage
		Me.DetermineFormatString()
	End Sub

	Public Sub New(ByVal name As String, ByVal isNullable As Boolean, _
		ByVal minValue As DateTime, ByVal maxValue As DateTime, _
		ByVal usage As DateTimeUsage)
		MyBase.New(name, isNullable)
		' Usage is set before SetRange so that the given bounds are trimmed under that usage.
		Me.myUsage = usage
		Me.SetRange(minValue, maxValue)
		Me.DetermineFormatString()
	End Sub

	Public Sub New(ByVal name As String, ByVal isNullable As Boolean, _
		ByVal minValue As DateTime, ByVal maxValue As DateTime, _
		ByVal defaultValue As DateTime, ByVal usage As DateTimeUsage)
		MyBase.New(name, isNullable)
		Me.myUsage = usage
		Me.SetRange(minValue, maxValue)
		' This runs after myUsage is set, so the default is trimmed under the given usage.
		Me.DefaultValue = defaultValue
		Me.DetermineFormatString()
	End Sub

	Public Property MinValue() As DateTime
		Get
			Return DirectCast(Me.MinObject, DateTime)
		End Get
		Set(ByVal value As DateTime)
			' Both bound setters go through SetRange, so the ordering check and the default
			' revalidation apply; setting MinValue to or past the current MaxValue throws.
			Me.SetRange(value, Me.MaxValue)
		End Set
	End Property

	Public Property MaxValue() As DateTime
		Get
			Return DirectCast(Me.MaxObject, DateTime)
		End Get
		Set(ByVal value As DateTime)
			Me.SetRange(Me.MinValue, value)
		End Set
	End Property

	''' <summary>
	''' Starts as DateOnly, which the constructors without a usage argument keep.
	''' </summary>
	Private myUsage As DateTimeUsage = DateTimeField.DateTimeUsage.DateOnly
	Public Property Usage() As DateTimeUsage
		Get
			Return Me.myUsage
		End Get
		Set(ByVal value As DateTimeUsage)
			Me.myUsage = value
			' Assigning each bound to itself sends it through SetRange, which re-trims both bounds
			' and revalidates the default under the new usage before the default and format string
			' are refreshed.
			Me.MinValue = Me.MinValue
			Me.MaxValue = Me.MaxValue
			If Me.HasDefault Then Me.DefaultValue = Me.DefaultValue
			Me.DetermineFormatString()
		End Set
	End Property

	Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
		Dim errorMessage As String = MyBase.GetValueErrorMessage(value)
		' The extra checks run only when the base found no error and the value is not DBNull.
		If errorMessage.Length = 0 And Not Convert.IsDBNull(value) Then
			If TypeOf value Is DateTime Then
				Dim d As Date = CDate(value)
				' Range is checked before precision. For example, 2020-05-01 10:00 fails DateOnly
				' because its TimeOfDay is not zero, and 10:15:30 fails DateAndHourMinute because
				' trimming gives 10:15:00, which differs.
				If d < Me.MinValue Or d > Me.MaxValue Then
					Return Me.RangeErrorMessage
				ElseIf myUsage = DateTimeField.DateTimeUsage.DateOnly And _
					d.TimeOfDay.Ticks <> 0 Then
					Return "Das Feld " & Me.FriendlyName & _
						" kann nur ein Datum ohne Uhrzeit enthalten."
				ElseIf myUsage = DateTimeField.DateTimeUsage.DateAndHourMinute AndAlso _
					Me.TrimToUsage(d) <> d Then
					Return "Das Feld " & Me.FriendlyName & _
						" kann nur ein Datum, Stunden und Minuten enthalten."
				End If
			Else
				' Any value that is not a DateTime, such as a string, is reported as not being a
				' date.
				Return "Das Feld " & Me.FriendlyName & " ist kein Datum."
			End If
		End If
		Return errorMessage
	End Function

	Public Overrides ReadOnly Property VbTypeName() As String
		Get
			Return "Date"
		End Get
	End Property

	Public Overrides Function FormatValueForVb(ByVal value As Object) As String
		If value Is Nothing OrElse Convert.IsDBNull(value) Then
			Return String.Empty
		Else
			' Produces a VB date literal with the separators as escaped literals, for example
			' #5/1/2020 14:30:00#.
			Return String.Format("{0:\#M\/d\/yyyy HH\:mm\:ss\#}", CType(value, DateTime))
		End If
	End Function

	Public Overrides Function FormatValueForSqlServer(ByVal value As Object) As String
		If value Is Nothing OrElse Convert.IsDBNull(value) Then
			Return "NULL"
		Else
			' Writes an invariant-culture string for style 121, for example CONVERT(DATETIME,
			' '2020-05-01 14:30:00', 121); fractions of a second are not included.
			Return String.Format(CultureInfo.InvariantCulture, "CONVERT(DATETIME, '{0:yyyy-MM-dd HH:mm:ss}', 121)", CType(value, DateTime))
		End If
	End Function

	Public Overrides Function GetSqlToStringExpression( _
		ByVal tableAliasToUse As String, ByVal nestingLevel As Integer, _
		ByVal potentialGroupByExpressions As System.Collections.Specialized.StringCollection _
		) As String
		Dim potential As String = tableAliasToUse & "." & Me.GetAliasInFindView()
		' The column reference is added to the group-by candidates only once, so repeated calls do
		' not duplicate it.
		If Not potentialGroupByExpressions Is Nothing AndAlso _
			Not potentialGroupByExpressions.Contains(potential) Then
			potentialGroupByExpressions.Add(potential)
		End If
		Dim result As New System.Text.StringBuilder()
		' For a nullable DateOnly field the result is COALESCE(SUBSTRING(CONVERT(NVARCHAR(50),
		' t.col, 120), 1, 10), N''). Style 120 gives yyyy-mm-dd hh:mi:ss, the substring keeps the
		' ten date characters, and NULL becomes an empty string. DateAndTime uses style 121, which
		' adds milliseconds.
		If Me.IsNullable Then result.Append("COALESCE(")
		If Me.Usage = DateTimeUsage.DateOnly Then
			result.Append("SUBSTRING(")
		End If
		result.Append("CONVERT(NVARCHAR(50), ")
		result.Append(tableAliasToUse)
		result.Append(".")
		result.Append(Me.GetAliasInFindView())
		If Me.Usage = DateTimeUsage.DateAndTime Then
			result.Append(", 121)")
		Else
			result.Append(", 120)")
		End If
		If Me.Usage = DateTimeUsage.DateOnly Then
			result.Append(", 1, 10)")
		End If
		If Me.IsNullable Then result.Append(", N'')")
		Return result.ToString()
	End Function

	Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder, ByVal serverFieldName As String)
		MyBase.AddSqlServerCheckExpression(conditionBuilder, serverFieldName)
		' Mirrors the precision checks of GetValueErrorMessage as database constraints; nullable
		' columns wrap the test in IS NULL OR so that NULL passes.
		If myUsage = DateTimeUsage.DateOnly Then
			If Me.IsNullable Then
				conditionBuilder.AddExpression( _
					String.Format("{0} IS NULL OR (" & _
					 "DATEPART(HOUR, {0}) = 0 AND " & _
					 "DATEPART(MINUTE, {0}) = 0 AND " & _
					 "DATEPART(SECOND, {0}) = 0 AND " & _
					 "DATEPART(MILLISECOND, {0}) = 0)", serverFieldName))
			Else
				conditionBuilder.AddExpression( _
					String.Format("DATEPART(HOUR, {0}) = 0 AND " & _
					 "DATEPART(MINUTE, {0}) = 0 AND " & _
					 "DATEPART(SECOND, {0}) = 0 AND " & _
					 "DATEPART(MILLISECOND, {0}) = 0", serverFieldName))
			End If
		ElseIf myUsage = DateTimeUsage.DateAndHourMinute Then
			If Me.IsNullable Then
				conditionBuilder.AddExpression( _
					String.Format("{0} IS NULL OR (" & _
					 "DATEPART(SECOND, {0}) = 0 AND " & _
					 "DATEPART(MILLISECOND, {0}) = 0)", serverFieldName))
			Else
				conditionBuilder.AddExpression( _
					String.Format("DATEPART(SECOND, {0}) = 0 AND " & _
					 "DATEPART(MILLISECOND, {0}) = 0", serverFieldName))
			End If
		End If
	End Sub

	Public Overrides ReadOnly Property DataType() As System.Type
		Get
			Dim defaultV As DateTime
			Return defaultV.GetType()
		End Get
	End Property

	Public Overrides ReadOnly Property SqlServerTypeName() As String
		Get
			Return "DATETIME"
		End Get
	End Property

	Public Overrides Function CreateSqlServerParameter() As System.Data.SqlClient.SqlParameter
		Return New SqlParameter(MyBase.Name, System.Data.SqlDbType.DateTime)
	End Function

	Public Overrides Function FormatValueForSqlServerReportingServicesUrlParameter(ByVal value As Object) As String
		If value Is Nothing OrElse Convert.IsDBNull(value) Then
			Return String.Empty
		Else
			' Uses the current culture's default DateTime format, unlike the invariant SQL
			' literal.
			Return (CType(value, DateTime)).ToString(DateTimeFormatInfo.CurrentInfo)
		End If
	End Function

	Public Overrides ReadOnly Property MicrosoftOfficeFormatString() As String
		Get
			' Uses day-first patterns; DateAndTime falls to Case Else, which adds seconds.
			Select Case Me.Usage
				Case DateTimeUsage.DateOnly
					Return "dd.MM.yyyy"
				Case DateTimeUsage.DateAndHourMinute
					Return "dd.MM.yyyy hh:mm"
				Case Else
					Return "dd.MM.yyyy hh:mm:ss"
			End Select
		End Get
	End Property

	Protected Overrides Function DataGateGetDefaultValueRepresentationForFieldPropertyXmlCommentText(ByVal namedObjectToUse As INamedObject) As String
		If Me.HasDefault Then
			' Compares today at midnight with the default. A zero difference reads as the current
			' date, and up to 14 days either way is written as a TimeSpan: a default three days
			' back gives "3.00:00:00 before the current date". Anything further away is shown as
			' the formatted value.
			Dim difference As TimeSpan = DateTime.Today.Subtract(Me.DefaultValue)
			If difference.Ticks = 0 Then
				Return "Default value is the current date."
			ElseIf Math.Abs(difference.Days) <= 14 Then
				If difference.Ticks > 0 Then
					Return String.Concat("Default value is ", difference.ToString(), " before the current date.")
				Else
					' The negative span is made positive so the text reads as a duration after
					' today.
					difference = TimeSpan.FromTicks(Math.Abs(difference.Ticks))
					Return String.Concat("Default value is ", difference.ToString(), " after the current date.")
				End If
			Else
				Return _
					String.Concat("Default value is ", FormatValue(Me.UntypedDefaultValue), ".")
			End If
		Else
			Return MyBase.DataGateGetDefaultValueRepresentationForFieldPropertyXmlCommentText(namedObjectToUse)
		End If
	End Function

	Public Overrides Function DataGateGetFieldPropertyXmlCommentText(ByVal namedObjectToUse As INamedObject) As String
		' Appends the usage name, for example " Usage is DateOnly.", to the base comment text.
		Return String.Concat(MyBase.DataGateGetFieldPropertyXmlCommentText(namedObjectToUse), _
			" Usage is ", Me.Usage.ToString(), ".")
	End Function

	Public Overrides Sub AutoCreateSupplementalFields( _
		ByVal args As AutoCreateSupplementalFieldsArgs)

		If args Is Nothing Then Throw New ArgumentNullException("args")
		' After the base supplements, adds year, month, day and weekday fields computed by
		' DATEPART on the column. The year field's bounds come from the years of MinValue and
		' MaxValue, for example 1900 to 2099.
		MyBase.AutoCreateSupplementalFields(args)
		' Create additional
		args.AddDefinition( _
			New YearField(Me.Name & "AutoYear", Me.IsNullable, Me.MinValue.Year, Me.MaxValue.Year) _
			With {.FriendlyName = Me.FriendlyName & " - Jahr"}, _
			"DATEPART(YEAR, {0})", Me.Name)
		args.AddDefinition( _
			New MonthField(Me.Name & "AutoMonth", Me.IsNullable) _
			With {.FriendlyName = Me.FriendlyName & " - Monat"}, _
			"DATEPART(MONTH, {0})", Me.Name)
		args.AddDefinition( _
			New DayOfMonthField(Me.Name & "AutoDay", Me.IsNullable) _
			With {.FriendlyName = Me.FriendlyName & " - Tag"}, _
			"DATEPART(DAY, {0})", Me.Name)
		' The % 7 maps a DATEPART result of 7 to 0, so the weekday values run from 0 to 6.
		args.AddDefinition( _
			New DayOfWeekField(Me.Name & "AutoWeekday", Me.IsNullable) _
			With {.FriendlyName = Me.FriendlyName & " - Wochentag"}, _
			"DATEPART(WEEKDAY, {0}) % 7", Me.Name)
		' Relies on the enum order DateOnly < DateAndHourMinute < DateAndTime. Time parts are
		' added only when the usage keeps hours and minutes, and the second field only for
		' DateAndTime.
		If Me.Usage >= DateTimeUsage.DateAndHourMinute Then
			args.AddDefinition(New DateTimeField(Me.Name & "AutoDate", Me.IsNullable) _
				With {.FriendlyName = Me.FriendlyName & " - Datum"}, _
				"CONVERT(DATETIME, CONVERT(DATE, {0}))", Me.Name)
			args.AddDefinition( _
				New HourField(Me.Name & "AutoHour", Me.IsNullable) _
				With {.FriendlyName = Me.FriendlyName & " - Stunde"}, _
				"DATEPART(HOUR, {0})", Me.Name)
			args.AddDefinition( _
				New MinuteOrSecondField(Me.Name & "AutoMinute", Me.IsNullable) _
				With {.FriendlyName = Me.FriendlyName & " - Minute"}, _
				"DATEPART(MINUTE, {0})", Me.Name)
			If Me.Usage >= DateTimeUsage.DateAndTime Then
				args.AddDefinition( _
					New MinuteOrSecondField(Me.Name & "AutoSecond", Me.IsNullable) _
					With {.FriendlyName = Me.FriendlyName & " - Sekunde"}, _
					"DATEPART(SECOND, {0})", Me.Name)
			End If
			' Time of day is stored as ticks, like TimeSpanTickField values: seconds since
			' midnight times 10,000,000. For example, 14:30 gives 52,200 seconds and
			' 522,000,000,000 ticks. Precision is Second for DateAndTime and Minute otherwise.
			args.AddDefinition(New TimeSpanTickField( _
				Me.Name & "AutoTimeOfDay", Me.IsNullable, _
				If(Me.Usage = DateTimeUsage.DateAndTime, TimeSpanTickField.TimestampPrecision.Second, TimeSpanTickField.TimestampPrecision.Minute)) _
				With {.FriendlyName = Me.FriendlyName & " - Uhrzeit"}, _
				"CONVERT(BIGINT, DATEDIFF(SECOND, '19000101', CONVERT(TIME, {0}))) * 10000000", Me.Name)
		End If
	End Sub
End Class

End Namespace
