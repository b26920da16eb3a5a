' Checks, when a master row is saved, that its numeric sum field equals the total of a numeric
' field over its child rows. The base class loads the child total for each added or modified row.
' This class skips rows whose sum field is null and compares the rest. A mismatch is reported as a
' warning or by throwing, depending on the configured action.
Option Strict On
Imports System.Data

Namespace RowBasedBusinessRuleTypes
  ''' <summary>
  ''' Implements a rule that checks the sum of child fields vs. some master field.
  ''' </summary>
  Public Class NumericFieldMustEqualSumOfChildFieldsChecker : Inherits ChildFieldSumCalculatorBase
#Region " Constructor "
#Region " Public Sub New(sumField As NumericField, childField As NumericField, action As RowValidatorAction) "
    Public Sub New(ByVal sumField As NumericField, ByVal childField As NumericField, _
      ByVal action As RowValidatorAction)
      ' The sum field's table is used as the parent table, so the base class builds its sum query
      ' from the child field's table back to this table.
      MyBase.New(sumField.Parent, childField)
      myWholeSum = sumField
      myAction = action
    End Sub
#End Region
#End Region

#Region " Properties "
#Region " SumField As NumericField "
    Public ReadOnly Property SumField() As NumericField
      Get
        Return myWholeSum
      End Get
    End Property
    Private myWholeSum As NumericField
#End Region
#Region " Action As RowValidatorAction "
    Public ReadOnly Property Action() As RowValidatorAction
      Get
        Return myAction
      End Get
    End Property
    Private myAction As RowValidatorAction
#End Region
#End Region

#Region " Interface implementation on ChildFieldSumCalculatorBase "
    Protected Overrides Function ShallProcessRow(ByVal args As InterceptionArgs, _
      ByVal currentRow As DataRow) As Boolean
      ' A row whose sum field is null has no target value, so it is not checked.
      Return Not (Convert.IsDBNull(currentRow(SumField.Name)))
    End Function

    Protected Overrides Sub ProcessSum(ByVal args As InterceptionArgs, _
      ByVal currentRow As DataRow, ByVal detailSum As Decimal)
      'Perform the actual cross consistency check.
      Dim testedValue As Decimal = CType(currentRow(SumField.Name), Decimal)
      ' For example, children totalling 120 against a target of 100 give 20, so the message says
      ' the sum is 20 too "groß" (large). A total of 80 gives -20 and "klein" (small).
      Dim difference As Decimal = detailSum - testedValue
      If difference <> 0 Then
        Dim Comparison As String
        If difference > 0 Then
          Comparison = "groß"
        Else
          Comparison = "klein"
        End If
        Dim message As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, _
          "Der Zielwert {1} ({2}) wird noch nicht erreicht.{0}{0}Summe aus {3} der Datei {4}: {5}.{0}{0}Die Summe ist noch um {6} zu {7}.", _
          Environment.NewLine, SumField.FormatValue(testedValue), SumField.FriendlyName, _
          ChildField.FriendlyName, ChildField.Parent.FriendlyName, _
          ChildField.FormatValue(detailSum), SumField.FormatValue(Math.Abs(difference)), Comparison)
        'Treat the cross consistency problem according to Action.
        Select Case Action
          ' Only Warn and Abort are handled; any other action leaves the mismatch unreported.
          Case RowValidatorAction.Warn
            args.Accessor.DisplayMessage(message, False)
          Case RowValidatorAction.Abort
            ' Throwing passes the formatted message to the caller of the interception instead of
            ' only displaying it.
            Throw New InvalidOperationException(message)
        End Select
      End If
    End Sub

#End Region

  End Class
End Namespace
