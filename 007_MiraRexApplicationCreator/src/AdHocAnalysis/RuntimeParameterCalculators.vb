Imports MiraRex.ApplicationCreator.Wizards


Namespace AdHocAnalysis

	''' <summary>
	''' <p>Base class for all <see cref="RuntimeParameterCalculatorBase">runtime parameter calculators</see> that uses
	''' either the current date or a constant value for unit testing as the base for the calculations.</p>
	''' </summary>
	''' <remarks></remarks>
	Public MustInherit Class CurrentDateDependentRuntimeParameterCalculatorBase
		Inherits UnitTestableRuntimeParameterCalculatorBase(Of Date)


		''' <summary>
		''' <p>Creates a new unit testable runtime parameter calculator. When used in unit tests one
		''' can supply a constant and independent value for the current date. Therefore the user must provide
		''' a constant value for a Date or a generator function that returns a Date. When used in the production
		''' application the runtime parameter calculator automatically delivers the current date as the base
		''' value for the calculation.</p>
		''' </summary>
		''' <remarks></remarks>
		Protected Sub New()
			' The lambda reads Date.Today on every calculation, not once at construction, so a
			' long-lived calculator follows the system date. Date.Today carries no time part.
			MyBase.New(Function() Date.Today)
		End Sub

		''' <summary>
		''' <p>Creates a new unit testable runtime parameter calculator. When used in unit tests the runtime
		''' parameter calculator automatically uses the provide value for constantValueForUnitTest, 
		''' therefore making the test independent from the system date.</p>
		''' </summary>
		''' <param name="constantValueForUnitTest">The constant value for the calculator's base date if
		''' it's used in unit tests.</param>
		''' <remarks></remarks>
		Protected Sub New(ByVal constantValueForUnitTest As Date)
			MyBase.New(constantValueForUnitTest)
		End Sub

	End Class

	Public Class DateRuntimeParameterCalculator
		Inherits CurrentDateDependentRuntimeParameterCalculatorBase


		''' <summary>
		''' <p>Creates a new unit testable runtime parameter calculator. When used in unit tests one
		''' can supply a constant and independent value for the current date. Therefore the user must provide
		''' a constant value for a Date or a generator function that returns a Date. When used in the production
		''' application the runtime parameter calculator automatically delivers the curren date as the base
		''' value for the calculation.</p>
		''' <remarks></remarks>
		''' </summary>
		Public Sub New()

			MyBase.New()
			' Set explicitly instead of relying on the enum's zero value, so a new calculator
			' starts from the offset day itself rather than from a period boundary.
			StartPoint = DateRuntimeParameterCalculatorStartPoint.Day

		End Sub

		''' <summary>
		''' <p>Creates a new unit testable runtime parameter calculator. When used in unit tests the runtime
		''' parameter calculator automatically uses the provide value for constantValueForUnitTest, 
		''' therefore making the test independent from the system date.</p>
		''' </summary>
		''' <param name="constantValueForUnitTest">The constant value for the calculator's base date if
		''' it's used in unit tests.</param>
		''' <remarks></remarks>
		Public Sub New(ByVal constantValueForUnitTest As Date)

			MyBase.New(constantValueForUnitTest)
			StartPoint = DateRuntimeParameterCalculatorStartPoint.Day

		End Sub

		''' <summary>
		''' The years the base date is changed by.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property StartOffsetYears() As Integer
			Get
				Return _StartOffsetYears
			End Get
			Set(ByVal Value As Integer)
				_StartOffsetYears = Value
			End Set
		End Property
		Private _StartOffsetYears As Integer

		''' <summary>
		''' The months the base date is changed by.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property StartOffsetMonths() As Integer
			Get
				Return _StartOffsetMonths
			End Get
			Set(ByVal Value As Integer)
				_StartOffsetMonths = Value
			End Set
		End Property
		Private _StartOffsetMonths As Integer

		''' <summary>
		''' The days the base date is changed by.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property StartOffsetDays() As Integer
			Get
				Return _StartOffsetDays
			End Get
			Set(ByVal Value As Integer)
				_StartOffsetDays = Value
			End Set
		End Property
		Private _StartOffsetDays As Integer

		''' <summary>
		''' <p>The point the based date is taken from. You can e.g. get the first day of the quarter
		''' in the year that is xxx days away.</p>
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property StartPoint() As DateRuntimeParameterCalculatorStartPoint
			Get
				Return _StartPoint
			End Get
			Set(ByVal Value As DateRuntimeParameterCalculatorStartPoint)
				_StartPoint = Value
			End Set
		End Property
		Private _StartPoint As DateRuntimeParameterCalculatorStartPoint

		''' <summary>
		''' <p>Only use the following value of DayOfWeek when calculating. If you emulate e.g "first tuesday"
		''' by setting the base date to the first day of the month and selecting DayOfWeek.Tuesday the first
		''' tuesday after the first day of the month (i.e. first tuesday in the month) is used.</p>
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property OnlyThisDayOfWeek() As Nullable(Of DayOfWeek)
			Get
				Return _OnlyThisDayOfWeek
			End Get
			Set(ByVal Value As Nullable(Of DayOfWeek))
				_OnlyThisDayOfWeek = Value
			End Set
		End Property
		Private _OnlyThisDayOfWeek As Nullable(Of DayOfWeek)

		''' <summary>
		''' The years the result's base date is changed by.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property FinishOffsetYears() As Integer
			Get
				Return _FinishOffsetYears
			End Get
			Set(ByVal Value As Integer)
				_FinishOffsetYears = Value
			End Set
		End Property
		Private _FinishOffsetYears As Integer

		''' <summary>
		''' The months the result's base date is changed by.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property FinishOffsetMonths() As Integer
			Get
				Return _FinishOffsetMonths
			End Get
			Set(ByVal Value As Integer)
				_FinishOffsetMonths = Value
			End Set
		End Property
		Private _FinishOffsetMonths As Integer

		''' <summary>
		''' The days the result's base date is changed by.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property FinishOffsetDays() As Integer
			Get
				Return _FinishOffsetDays
			End Get
			Set(ByVal Value As Integer)
				_FinishOffsetDays = Value
			End Set
		End Property
		Private _FinishOffsetDays As Integer

		''' <summary>
		''' Steps by daysOffset until the condition holds and returns value unchanged if it already
		''' matches. With a weekday test and a step of plus or minus one it stops within six steps.
		''' Callers must pass a condition that the stepping reaches.
		''' </summary>
		Private Shared Function Move(ByVal value As DateTime, _
			ByVal condition As Predicate(Of DateTime), _
			ByVal daysOffset As Integer) As Date

			While (condition(value) = False)
				value = value.AddDays(daysOffset)
			End While

			Return value

		End Function

		''' <summary>
		''' Maps a month 1 to 12 to the first month of its quarter, e.g. month 8: (7 \ 3) * 3 + 1 =
		''' 7.
		''' </summary>
		Private Shared Function GetQuarterStart(ByVal month As Integer) As Integer

			Return ((month - 1) \ 3) * 3 + 1

		End Function


		''' <summary>
		''' <p>Calculates a new value.</p>
		''' </summary>
		''' <returns>A suggestion for the runtime parameter value using the rules given during configuration
		''' of the AdHoc analysis.</returns>
		''' <remarks></remarks>
		Public Overrides Function Calculate() As Object

			Dim initialDate As Date = GetInitialValue()
			Dim daysIncrement As Integer

			' Order matters: years, then months, then days. AddMonths clamps to the last valid
			' day, so day 31 of month 1 plus one month lands on the last day of month 2 before the
			' days are added.
			Dim startDate As Date = initialDate.AddYears(StartOffsetYears).AddMonths(StartOffsetMonths).AddDays(StartOffsetDays)

			Select Case StartPoint

				' An increment of -1 makes a weekday filter pick the nearest matching day on or
				' before the offset day.
				Case DateRuntimeParameterCalculatorStartPoint.Day
					' Nothing to do here
					daysIncrement = -1

				Case DateRuntimeParameterCalculatorStartPoint.FirstInWeek
					' Back to the Sunday on or before startDate. First cases then search forward
					' and Last cases search backward, so a weekday filter stays near the chosen
					' boundary.
					startDate = Move(startDate, _
									Function(value As DateTime) _
										value.DayOfWeek = DayOfWeek.Sunday, _
									-1)
					daysIncrement = 1

				Case DateRuntimeParameterCalculatorStartPoint.LastInWeek
					' Forward to the Saturday on or after startDate; the weekday filter then
					' searches backward within that week.
					startDate = Move(startDate, _
						Function(value As DateTime) _
							value.DayOfWeek = DayOfWeek.Saturday, _
						1)
					daysIncrement = -1

				Case DateRuntimeParameterCalculatorStartPoint.FirstInMonth
					startDate = New Date(startDate.Year, startDate.Month, 1)
					daysIncrement = 1

				Case DateRuntimeParameterCalculatorStartPoint.LastInMonth
					startDate = New Date(startDate.Year, startDate.Month, Date.DaysInMonth(startDate.Year, startDate.Month))
					daysIncrement = -1

				Case DateRuntimeParameterCalculatorStartPoint.FirstInQuarter
					startDate = New Date(startDate.Year, GetQuarterStart(startDate.Month), 1)
					daysIncrement = 1

				Case DateRuntimeParameterCalculatorStartPoint.LastInQuarter
					' Jumps to the third month of the quarter and then to its last day, e.g. month
					' 8 becomes month 9, day 30.
					startDate = New Date(startDate.Year, GetQuarterStart(startDate.Month) + 2, 1)
					startDate = New Date(startDate.Year, startDate.Month, Date.DaysInMonth(startDate.Year, startDate.Month))
					daysIncrement = -1

				Case DateRuntimeParameterCalculatorStartPoint.FirstInYear
					startDate = New Date(startDate.Year, 1, 1)
					daysIncrement = 1

				Case DateRuntimeParameterCalculatorStartPoint.LastInYear
					startDate = New Date(startDate.Year, 12, 31)
					daysIncrement = -1

				Case DateRuntimeParameterCalculatorStartPoint.FirstInTwoYearPeriod
					' Two-year periods begin in even years: 2023 \ 2 * 2 = 2022, and 2022 stays
					' 2022.
					startDate = New Date((startDate.Year \ 2) * 2, 1, 1)
					daysIncrement = 1

				Case DateRuntimeParameterCalculatorStartPoint.LastInTwoYearPeriod
					' The period ends in the odd year after its even start, so 2022 and 2023 both
					' give the last day of 2023.
					startDate = New Date((startDate.Year \ 2) * 2 + 1, 12, 31)
					daysIncrement = -1

			End Select

			' daysIncrement stays 0 only for a StartPoint that no Case handles. This check keeps
			' the weekday search from looping without moving.
			If (OnlyThisDayOfWeek.HasValue) AndAlso (daysIncrement <> 0) Then

				' Searches from the boundary toward the inside of the period, e.g. FirstInMonth
				' with Tuesday gives the first Tuesday of the month, within at most six steps.
				Do Until (startDate.DayOfWeek = OnlyThisDayOfWeek.Value)
					startDate = startDate.AddDays(daysIncrement)
				Loop

			End If

			' Finish offsets apply after the boundary and weekday search, e.g. LastInMonth with
			' FinishOffsetDays = 1 gives the first day of the next month.
			Return startDate.AddYears(FinishOffsetYears).AddMonths(FinishOffsetMonths).AddDays(FinishOffsetDays)

		End Function


		''' <summary>
		''' <p>Creates a step of the AdHoc analysis wizard that is used to configure the runtime parameter.</p>
		''' </summary>
		''' <returns>The wizard step dedicated to configuring the runtime parameter suggestion calculated by this calculator.</returns>
		''' <remarks></remarks>
		Public Overloads Overrides Function CreateWizardStep(ByVal condition As ConditionBase, ByVal inputField As InputField) As AdHocAnalysisRuntimeParameterDefinitionCalculationStepBase

			' Each calculator type supplies its own wizard step for configuring its settings.
			Return New AdHocAnalysisRuntimeParameterDefinitionDateCalculationStep(condition, inputField)

		End Function


	End Class

	Public Class IntegerRuntimeParameterCalculator
		Inherits CurrentDateDependentRuntimeParameterCalculatorBase


		''' <summary>
		''' <p>Creates a new unit testable runtime parameter calculator. When used in unit tests one
		''' can supply a constant and independent value for the current date. Therefore the user must provide
		''' a constant value for a Date or a generator function that returns a Date. When used in the production
		''' application the runtime parameter calculator automatically delivers the curren date as the base
		''' value for the calculation.</p>
		''' <remarks></remarks>
		''' </summary>
		Public Sub New()

			MyBase.New()

		End Sub

		''' <summary>
		''' <p>Creates a new unit testable runtime parameter calculator. When used in unit tests the runtime
		''' parameter calculator automatically uses the provide value for constantValueForUnitTest, 
		''' therefore making the test independent from the system date.</p>
		''' </summary>
		''' <param name="constantValueForUnitTest">The constant value for the calculator's base date if
		''' it's used in unit tests.</param>
		''' <remarks></remarks>
		Public Sub New(ByVal constantValueForUnitTest As Date)

			MyBase.New(constantValueForUnitTest)

		End Sub

		''' <summary>
		''' <p>The point the based date is taken from. You can e.g. get the first day of the quarter
		''' in the year that is xxx days away.</p>
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property StartPoint() As IntegerRuntimeParameterCalculatorStartPoint
			Get
				Return _StartPoint
			End Get
			Set(ByVal Value As IntegerRuntimeParameterCalculatorStartPoint)
				_StartPoint = Value
			End Set
		End Property
		Private _StartPoint As IntegerRuntimeParameterCalculatorStartPoint

		''' <summary>
		''' The offset for the result's base value.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property Offset() As Integer
			Get
				Return _Offset
			End Get
			Set(ByVal Value As Integer)
				_Offset = Value
			End Set
		End Property
		Private _Offset As Integer


		''' <summary>
		''' <p>Calculates a new value.</p>
		''' </summary>
		''' <returns>A suggestion for the runtime parameter value using the rules given during configuration
		''' of the AdHoc analysis.</returns>
		''' <remarks></remarks>
		Public Overrides Function Calculate() As Object

			Dim integerStartValue As Integer
			Dim initialValue As Date = GetInitialValue()

			' A StartPoint that no Case handles leaves integerStartValue at 0, so the result is
			' Offset alone.
			Select Case StartPoint

				Case IntegerRuntimeParameterCalculatorStartPoint.CurrentYear
					integerStartValue = initialValue.Year

				Case IntegerRuntimeParameterCalculatorStartPoint.CurrentMonth
					integerStartValue = initialValue.Month

				Case IntegerRuntimeParameterCalculatorStartPoint.CurrentStartOfQuarterMonth
					' Same formula as GetQuarterStart: month 11 gives (10 \ 3) * 3 + 1 = 10.
					integerStartValue = ((initialValue.Month - 1) \ 3) * 3 + 1

				Case IntegerRuntimeParameterCalculatorStartPoint.CurrentDayOfMonth
					integerStartValue = initialValue.Day

				Case IntegerRuntimeParameterCalculatorStartPoint.CurrentYearMonthInYYYYDDFormat
					' Year and month packed into one number: 2024 * 100 + 3 = 202403.
					integerStartValue = initialValue.Year * 100 + initialValue.Month

				Case IntegerRuntimeParameterCalculatorStartPoint.CurrentDayOfWeekStartingWithSundayAsZero
					' DayOfWeek numbers Sunday as 0 through Saturday as 6.
					integerStartValue = CInt(initialValue.DayOfWeek)

				Case IntegerRuntimeParameterCalculatorStartPoint.CurrentDayOfYear
					integerStartValue = initialValue.DayOfYear

				Case IntegerRuntimeParameterCalculatorStartPoint.DaysInCurrentMonth
					integerStartValue = Date.DaysInMonth(initialValue.Year, initialValue.Month)

				Case IntegerRuntimeParameterCalculatorStartPoint.EvenYear
					' Odd years round down to the even year before: 2023 gives 2022.
					integerStartValue = ((initialValue.Year \ 2) * 2)

			End Select

			' Offset is added with no wrap-around, so CurrentMonth 12 with Offset 1 gives 13, not
			' 1.
			Return integerStartValue + Offset

		End Function


		''' <summary>
		''' <p>Creates a step of the AdHoc analysis wizard that is used to configure the runtime parameter.</p>
		''' </summary>
		''' <returns>The wizard step dedicated to configuring the runtime parameter suggestion calculated by this calculator.</returns>
		''' <remarks></remarks>
		Public Overloads Overrides Function CreateWizardStep(ByVal condition As ConditionBase, ByVal inputField As InputField) As AdHocAnalysisRuntimeParameterDefinitionCalculationStepBase

			Return New AdHocAnalysisRuntimeParameterDefinitionIntegerCalculationStep(condition, inputField)

		End Function

	End Class

End Namespace
