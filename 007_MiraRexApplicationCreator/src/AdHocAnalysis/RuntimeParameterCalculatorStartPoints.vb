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

End Namespace
