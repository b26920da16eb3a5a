Imports MiraRex.ApplicationCreator.AdHocAnalysis
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowBasedBusinessRuleTypes


  ''' <summary>
  ''' Class for maintaining detail integers from range integers
  ''' </summary>
  ''' <seealso cref="FromToRangeDeterminesDetailRowsBase(Of T)"/>
  Public Class IntegerFromToRangeDeterminesDetailRows
    Inherits FromToRangeDeterminesDetailRowsBase(Of Integer)

    ''' <summary>Creates a new instance.</summary>
    ''' <param name="masterTableFromField">The integer field that determines the lower bound in the master table (must not be null)</param>
    ''' <param name="masterTableToField">The integer field that determines the upper bound in the master table (must not be null)</param>
    ''' <param name="detailTableValueField">The integer field that determines the detail value in the detail table (must not be null)</param>
    ''' <exception cref="ArgumentNullException">If <paramref name="masterTableFromField"/>, <paramref name="masterTableToField"/> or <paramref name="detailTableValueField"/> is null.</exception>
    ''' <exception cref="ArgumentException">If <paramref name="masterTableFromField"/> and <paramref name="masterTableToField"/> do not belong to the same <see cref="Table"/>.</exception>
    Public Sub New(masterTableFromField As IntegerField, masterTableToField As IntegerField, detailTableValueField As IntegerField)
      ' The cast hands the detail field to the base constructor as RangeValidatingField.
      MyBase.New(masterTableFromField, masterTableToField, DirectCast(detailTableValueField, RangeValidatingField))
    End Sub

    ''' <summary>
    ''' When overridden in a derived class, gets the target values ranging between <paramref name="fromValue"/> and <paramref name="toValue"/>.
    ''' </summary>
    ''' <param name="fromValue">The lower bound (as in master table from field)</param>
    ''' <param name="toValue">The upper bound (as in master table to field)</param>
    ''' <returns>The list of values</returns>
    ''' <remarks>Every derived class must ensure that neither a null nor empty collection is returned. Otherwise a internal error will be thrown.</remarks>
    Protected Overrides Function GetTargetValues(fromValue As Integer, toValue As Integer) As System.Collections.Generic.ICollection(Of Integer)
      ' Both bounds are included, so the list has toValue - fromValue + 1 entries. For example, 3
      ' to 5 gives 3, 4, 5. When fromValue > toValue the loop never runs and the list is empty,
      ' which the remarks above do not allow, so callers must pass fromValue <= toValue.
      Dim list = New List(Of Integer)
      For i = fromValue To toValue
        list.Add(i)
      Next
      Return list
    End Function

  End Class
End Namespace
