Option Strict On
Option Explicit On

Imports MiraRex.Utilities

Namespace FieldTypes
	''' <summary>
	''' Base for integer fields holding one part of a date or time. Minimum and maximum are offered,
	''' other statistics are not.
	''' </summary>
	Public MustInherit Class DateTimePartField
		Inherits IntegerField

		Protected Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Integer, ByVal maxValue As Integer)
			MyBase.New(name, isNullable, minValue, maxValue)
		End Sub

		Protected Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Integer, ByVal maxValue As Integer, ByVal defaultValue As Integer)
			MyBase.New(name, isNullable, minValue, maxValue, defaultValue)
		End Sub

		Public Overrides ReadOnly Property SupportsStatisticalComputations() As Boolean
			Get
				Return False
			End Get
		End Property

		Public Overrides ReadOnly Property SupportsMinMaxComputations() As Boolean
			Get
				Return True
			End Get
		End Property
	End Class

	Public Class YearField
		Inherits DateTimePartField

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Creates a new YearField.
		''' </summary>
		''' <param name="name">Name of the field.</param>
		''' <param name="isNullable">
		''' A Boolean value that indicates whether the field should store
		''' <b>NULL</b>.
		''' </param>
		''' <param name="minValue">The minimum value accepted by the Field.</param>
		''' <param name="maxValue">The maximum value accepted by the Field.</param>
		''' <param name="defaultValue">The default value.</param>
		''' <remarks>
		''' The default format string is <b>0</b>.
		''' </remarks>
		''' -----------------------------------------------------------------------------
		Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Integer, ByVal maxValue As Integer, ByVal defaultValue As Integer)
			' The range is checked before the default is stored. The default itself is not checked
			' against the range.
			MyBase.New(name, isNullable, minValue, maxValue, defaultValue)
			FormatString = "0"
		End Sub

		Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Integer, ByVal maxValue As Integer)
			MyBase.New(name, isNullable, minValue, maxValue)
			FormatString = "0"
		End Sub

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Creates a new YearField.
		''' </summary>
		''' <param name="name">Name of the field.</param>
		''' <param name="isNullable">
		''' A Boolean value that indicates whether the field should store
		''' <b>NULL</b>.
		''' </param>
		''' <param name="minValue">The minimum value accepted by the Field.</param>
		''' <remarks>
		''' The default value for the maximum is <b>2099</b>.<br/>
		''' The default format string is <b>0</b>.
		''' </remarks>
		''' -----------------------------------------------------------------------------
		Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Integer)
			' Without an explicit maximum the upper bound is 2099.
			MyBase.New(name, isNullable, minValue, 2099)
			FormatString = "0"
		End Sub

		Protected Overrides Function DataGateGetDefaultValueRepresentationForFieldPropertyXmlCommentText(ByVal namedObjectToUse As Utilities.INamedObject) As String
			If HasDefault Then
				' Positive means the default lies in the past. E.g. with a default of this year
				' minus 2, diff is 2 and the text reads "2 years before".
				Dim diffToCurrentYear As Integer = Date.Today.Year - DefaultValue
				' The text depends on the day the code is generated, so the same field can produce
				' different comments later.
				If diffToCurrentYear = 0 Then
					Return "Default value is the current year."
				ElseIf Math.Abs(diffToCurrentYear) < 3 Then
					Return String.Format( _
					 "Default value is {0} {1} {2} the current year.", _
					 Math.Abs(diffToCurrentYear), _
					 If(Math.Abs(diffToCurrentYear) = 1, "year", "years"), _
					 If(diffToCurrentYear > 0, "before", "after"))
				End If
			End If
			Return MyBase.DataGateGetDefaultValueRepresentationForFieldPropertyXmlCommentText(namedObjectToUse)
		End Function
	End Class

	Public Class MonthField
		Inherits DateTimePartField

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Creates a new MonthField.
		''' </summary>
		''' <param name="name">Name of the field.</param>
		''' <param name="isNullable">
		''' A Boolean value that indicates whether the field should store
		''' <b>NULL</b>.
		''' </param>
		''' <remarks>
		''' The value range is from 1 to 12, the default format string is "00".
		''' </remarks>
		''' -----------------------------------------------------------------------------
		Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
			' Months are numbered 1 to 12. The "00" format pads single digits, e.g. 3 becomes
			' "03".
			MyBase.New(name, isNullable, 1, 12)
			FormatString = "00"
		End Sub

		Protected Overrides Function DataGateGetDefaultValueRepresentationForFieldPropertyXmlCommentText(ByVal namedObjectToUse As Utilities.INamedObject) As String
			If HasDefault Then
				' Month numbers are subtracted without wrapping across the year end. In January a
				' December default gives -11 and falls through to the base text, not "1 month
				' before".
				Dim diffToCurrentMonth As Integer = Date.Today.Month - DefaultValue
				If diffToCurrentMonth = 0 Then
					Return "Default value is the current month."
				ElseIf Math.Abs(diffToCurrentMonth) < 3 Then
					Return String.Format( _
					 "Default value is {0} {1} {2} the current month.", _
					 Math.Abs(diffToCurrentMonth), _
					 If(Math.Abs(diffToCurrentMonth) = 1, "month", "months"), _
					 If(diffToCurrentMonth > 0, "before", "after"))
				End If
			End If
			Return MyBase.DataGateGetDefaultValueRepresentationForFieldPropertyXmlCommentText(namedObjectToUse)
		End Function
	End Class

	Public Class DayOfMonthField
		Inherits DateTimePartField

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Creates a new DayOfMonthField.
		''' </summary>
		''' <param name="name">Name of the field.</param>
		''' <param name="isNullable">
		''' A Boolean value that indicates whether the field should store
		''' <b>NULL</b>.
		''' </param>
		''' <remarks>
		''' The value range is from 1 to 31, the default format string is "00".
		''' </remarks>
		''' -----------------------------------------------------------------------------
		Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
			' 1 to 31 is accepted for every month. Whether a day exists in a given month is not
			' checked.
			MyBase.New(name, isNullable, 1, 31)
			FormatString = "00"
		End Sub
	End Class

	Public Class DayOfWeekField
		Inherits EnumerationField

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Creates a new DayOfWeekField.
		''' </summary>
		''' <param name="name">Name of the field.</param>
		''' <param name="isNullable">
		''' A Boolean value that indicates whether the field should store
		''' <b>NULL</b>.
		''' </param>
		''' <remarks>
		''' The Field is populated with the weekdays with their english names mapped
		''' to the german names
		''' </remarks>
		''' -----------------------------------------------------------------------------
		Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
			' Keys are the English day names, in the same order as System.DayOfWeek, which starts
			' at Sunday.
			MyBase.New(name, isNullable)
			With Entries
				.Add("Sunday", "Sonntag")
				.Add("Monday", "Montag")
				.Add("Tuesday", "Dienstag")
				.Add("Wednesday", "Mittwoch")
				.Add("Thursday", "Donnerstag")
				.Add("Friday", "Freitag")
				.Add("Saturday", "Samstag")
			End With
		End Sub
	End Class

	Public Class HourField
		Inherits DateTimePartField

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Creates a new HourField.
		''' </summary>
		''' <param name="name">Name of the field.</param>
		''' <param name="isNullable">
		''' A Boolean value that indicates whether the field should store
		''' <b>NULL</b>.
		''' </param>
		''' <remarks>
		''' The value range is from 0 to 23, the default format string is "00".
		''' </remarks>
		''' -----------------------------------------------------------------------------
		Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
			' Hours use the 24-hour range 0 to 23.
			MyBase.New(name, isNullable, 0, 23)
			FormatString = "00"
		End Sub
	End Class

	Public Class MinuteOrSecondField
		Inherits DateTimePartField

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Creates a new MinuteOrSecondField.
		''' </summary>
		''' <param name="name">Name of the field.</param>
		''' <param name="isNullable">
		''' A Boolean value that indicates whether the field should store
		''' <b>NULL</b>.
		''' </param>
		''' <remarks>
		''' The value range is from 0 to 59, the default format string is "00".
		''' </remarks>
		''' -----------------------------------------------------------------------------
		Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
			' One class serves both minutes and seconds, since both range from 0 to 59.
			MyBase.New(name, isNullable, 0, 59)
			FormatString = "00"
		End Sub
	End Class

	Public Class MillisecondField
		Inherits DateTimePartField

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Creates a new MillisecondField.
		''' </summary>
		''' <param name="name">Name of the field.</param>
		''' <param name="isNullable">
		''' A Boolean value that indicates whether the field should store
		''' <b>NULL</b>.
		''' </param>
		''' <remarks>
		''' The value range is from 0 to 999, the default format string is "0".
		''' </remarks>
		''' -----------------------------------------------------------------------------
		Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
			' Unlike the other parts, milliseconds are not zero-padded, e.g. 5 shows as "5".
			MyBase.New(name, isNullable, 0, 999)
			FormatString = "0"
		End Sub
	End Class

End Namespace
