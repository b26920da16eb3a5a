Option Strict On
Option Explicit On

Namespace AdHocAnalysis

  ''' <summary>
  ''' Defines the possible starting points for a date runtime parameter calculator.
  ''' </summary>
  Public Enum DateRuntimeParameterCalculatorStartPoint
    ''' <summary>
    ''' The values are explicit, so stored start points stay stable. Each Last member is its First
    ''' counterpart plus 5: FirstInWeek 1 pairs with LastInWeek 6.
    ''' </summary>
    Day = 0
    FirstInWeek = 1
    FirstInMonth = 2
    FirstInQuarter = 3
    FirstInYear = 4
    FirstInTwoYearPeriod = 5
    LastInWeek = 6
    LastInMonth = 7
    LastInQuarter = 8
    LastInYear = 9
    LastInTwoYearPeriod = 10
  End Enum

  ''' <summary>
  ''' Creates runtime parameter calculators for input fields.
  ''' </summary>
  Public Interface IRuntimeParameterCalculatorFactory
    ''' <summary>
    ''' Creates the calculator for inputField. Callers depend only on the shared base type that is
    ''' returned.
    ''' </summary>
    Function CreateCalculator(ByVal inputField As InputField) As RuntimeParameterCalculatorBase
  End Interface

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Defines the possible starting points for a <see cref="IntegerRuntimeParameterCalculator"/>.
  ''' </summary>
  ''' -----------------------------------------------------------------------------
  Public Enum IntegerRuntimeParameterCalculatorStartPoint
    ''' <summary>
    ''' These members have implicit values counting from zero in declaration order, so inserting a
    ''' member shifts every later value.
    ''' </summary>
    CurrentYear
    CurrentMonth
    CurrentStartOfQuarterMonth
    CurrentDayOfMonth
    CurrentYearMonthInYYYYDDFormat
    CurrentDayOfWeekStartingWithSundayAsZero
    CurrentDayOfYear
    DaysInCurrentMonth
    EvenYear
  End Enum

  ''' <summary>
  ''' The Structure constraint limits generators to value types such as Integer or Date.
  ''' </summary>
  Public Delegate Function RuntimeParameterValueGenerator(Of T As Structure)() As T

End Namespace
