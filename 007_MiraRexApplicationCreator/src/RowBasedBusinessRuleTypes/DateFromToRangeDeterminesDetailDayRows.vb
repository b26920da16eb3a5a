Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.AdHocAnalysis

Namespace RowBasedBusinessRuleTypes

  ''' <summary>
  ''' Class for maintaining detail table datetimes (truncated to day precision) from master table from and to datetimes.
  ''' </summary>
  ''' <seealso cref="FromToRangeDeterminesDetailRowsBase(Of T)"/>
  Public Class DateFromToRangeDeterminesDetailDayRows
    Inherits FromToRangeDeterminesDetailRowsBase(Of Date)

    ''' <summary>Creates a new instance.</summary>
    ''' <param name="masterTableFromField">The datetime field that determines the lower bound in the master table (must not be null)</param>
    ''' <param name="masterTableToField">The datetime field that determines the upper bound in the master table (must not be null)</param>
    ''' <param name="detailTableValueField">The datetime field that determines the detail value in the detail table (must not be null)</param>
    ''' <exception cref="ArgumentNullException">If <paramref name="masterTableFromField"/>, <paramref name="masterTableToField"/> or <paramref name="detailTableValueField"/> is null.</exception>
    ''' <exception cref="ArgumentException">If <paramref name="masterTableFromField"/> and <paramref name="masterTableToField"/> do not belong to the same <see cref="Table"/>.</exception>
    Public Sub New(masterTableFromField As DateTimeField, masterTableToField As DateTimeField, detailTableValueField As DateTimeField)
      MyBase.New(masterTableFromField, masterTableToField, DirectCast(detailTableValueField, RangeValidatingField))
    End Sub

    ''' <summary>
    ''' When overridden in a derived class, gets the target values ranging between <paramref name="fromValue"/> and <paramref name="toValue"/>.
    ''' </summary>
    ''' <param name="fromValue">The lower bound (as in master table from field)</param>
    ''' <param name="toValue">The upper bound (as in master table to field)</param>
    ''' <returns>The list of values</returns>
    ''' <remarks>Every derived class must ensure that neither a null nor empty collection is returned. Otherwise a internal error will be thrown.</remarks>
    Protected Overrides Function GetTargetValues(fromValue As Date, toValue As Date) As System.Collections.Generic.ICollection(Of Date)
      Dim list = New List(Of Date)
      ' Only the start is cut to midnight and the end keeps its time of day. So a range from day 1
      ' at 15:00 to day 3 at 08:00 yields days 1, 2 and 3: day 3 at 00:00 is still <= day 3 at
      ' 08:00. An end earlier than the start's midnight yields an empty list, which the remarks
      ' forbid.
      Dim d = fromValue.Date
      While d <= toValue
        list.Add(d)
        d = d.AddDays(1)
      End While
      Return list
    End Function

  End Class
End Namespace
