' Describes a text field holding a share between 0 and 1, written as a plain number, a percentage
' or a fraction. CalculateValue parses the text and returns either the number or a German error
' message. GetValueErrorMessage uses it after the base string checks, and NumericValue exposes the
' number, with -1 for invalid text. The SQL Server check constraint limits only the characters and
' the length of the column, not the parsed range.
Imports System.Data.SqlClient
Imports System.Text
Imports MiraRex.Utilities.StringHandling.StringComparisonHelper

Namespace FieldTypes

Public Class FractionOrPercentStringField
  Inherits StringField

  Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal maxLength As Integer)
    MyBase.New(name, isNullable, 1, maxLength)
  End Sub 'New


  Public Overrides Function FormatValue(ByVal transaction As System.Data.IDbTransaction, _
                                        ByVal ignoreArbitraryRestrictions As Boolean, ByVal value As Object) _
  As String
    If value Is Nothing OrElse Convert.IsDBNull(value) _
    Then
      Return String.Empty
    Else
      ' Blanks are removed for display, while CalculateValue rejects them in input.
      Return value.ToString().Replace(" ", String.Empty)
    End If
  End Function 'FormatValue


  ''' <summary>
  ''' Sets errorMessage on every path, to an empty string on success, and parses with
  ''' Double.TryParse in the current culture. For example, "50%" gives 0.5; "0,5" gives 0.5 where a
  ''' comma is the decimal separator; "50" exceeds 1 and is read as a percentage, 0.5; and "1/4"
  ''' gives 0.25.
  ''' </summary>
  Private Sub CalculateValue(ByVal stringValue As String, ByRef numericValue As Double, _
                             ByRef errorMessage As String)
    If stringValue.Contains(" ") Then
      errorMessage = "Im Feld " & FriendlyName & " sind keine Leerschritte zulässig."
      Return
    End If
    ' Only the first slash splits the text, so "1/2/3" fails because "2/3" is not a number.
    Dim division As Integer = stringValue.IndexOf("/")
    If division < 0 Then
      If stringValue.EndsWith("%") _
      Then
        Dim percentValue As Double
        If Double.TryParse(stringValue.Substring(0, stringValue.Length - 1), percentValue) Then
          numericValue = percentValue / 100
          errorMessage = String.Empty
        Else
          errorMessage = String.Format("Bei Angabe einer Prozentzahl im Feld {0} muss vor dem Prozentzeichen " _
                                       & "eine gültige Zahl stehen.", FriendlyName)
        End If
      Else
        If Double.TryParse(stringValue, numericValue) Then
          errorMessage = String.Empty
          If numericValue > 1.0 Then numericValue = numericValue / 100
        Else
          errorMessage = String.Format("Werte im Feld {0} müssen als Zahl (z. B. '0,5'), Prozentzahl " _
                                       & "(z. B. '50%') oder Bruch (z. B. '1/2') angegeben werden.",
                                       FriendlyName)
        End If
      End If
    Else
      Dim divisor As Double
      If Not Double.TryParse(stringValue.Substring(0, division), divisor) Then
        errorMessage = String.Format("Bei Angabe eines Bruchs im Feld {0} muss vor dem Divisionszeichen " _
                                     & "eine gültige Zahl stehen.", FriendlyName)
      Else
        Dim denominator As Double
        If Not Double.TryParse(stringValue.Substring(division + 1), denominator) Then
          errorMessage = String.Format("Bei Angabe eines Bruchs im Feld {0} muss nach dem Divisionszeichen " _
                                       & "eine gültige Zahl stehen.", FriendlyName)
        ElseIf denominator = 0.0 Then
          errorMessage = String.Format("Bei Angabe eines Bruchs im Feld {0} darf nach dem Divisionszeichen " _
                                       & "nicht die Zahl 0 stehen.", FriendlyName)
        Else
          numericValue = divisor / denominator
          errorMessage = String.Empty
        End If
      End If
    End If
    ' The final range check covers all three forms: "150" becomes 1.5 after the percentage rule
    ' and "3/2" gives 1.5, so both are rejected, as are negative values.
    If errorMessage.Length = 0 And (numericValue < 0.0 Or numericValue > 1.0) Then
      errorMessage = String.Format("Der Wert im Feld {0} muss als Zahl zwischen 0 und 1 bzw. 0% und 100% " _
                                   & "ausgewertet werden können.", FriendlyName)
    End If
  End Sub 'CalculateValue


  Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
    GetValueErrorMessage = MyBase.GetValueErrorMessage(value)
    Dim decimalValue As Double
    If GetValueErrorMessage.Length = 0 _
    AndAlso Not Convert.IsDBNull(value) Then
      ' The function's own result is passed by reference, so CalculateValue writes its message
      ' straight into the return value; the computed number is discarded.
      CalculateValue(DirectCast(value, String), decimalValue, GetValueErrorMessage)
    End If
  End Function 'GetValueErrorMessage


  Public Function NumericValue(ByVal stringValue As String) As Double
    Dim decimalValue As Double
    Dim errorMessage As String = String.Empty
    CalculateValue(stringValue, decimalValue, errorMessage)
    If errorMessage.Length <> 0 _
    Then
      ' -1 lies outside the 0 to 1 range that every valid value must have, so it marks invalid
      ' text.
      Return -1
    Else
      Return decimalValue
    End If
  End Function 'NumericValue


  Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder, _
                                                   ByVal serverFieldName As String)
    MyBase.AddSqlServerCheckExpression(conditionBuilder, serverFieldName)
    Dim sb As New StringBuilder()
    Dim conditionBuilder2 As New ConditionBuilder(ConditionBuilder.ConnectingOperator. _
                                                  ConnectWithOr)
    If Me.IsNullable Then
      conditionBuilder2.AddExpression(String.Format("{0} IS NULL", serverFieldName))
    End If 'IsNullable
    ' Adds one LIKE pattern per allowed length, with each position restricted to digits, comma,
    ' dot, slash and percent. With MinLength 1 and MaxLength 3, the OR list holds patterns of one,
    ' two and three bracket classes, plus IS NULL when the field is nullable.
    For i As Integer = 1 To Me.MaxLength
      sb.Append("[0123456789,./%]")
      If i >= Me.MinLength Then _
         conditionBuilder2.AddExpression(String.Format("{0} LIKE N'{1}'", serverFieldName, sb.ToString()))
    Next i
    conditionBuilder.AddExpression(conditionBuilder2.ToString())
  End Sub 'AddSqlServerCheckExpression

End Class 'FractionOrPercentStringField

End Namespace 'MiraRex.ApplicationCreator.FieldTypes
