' Validates and normalizes a text column holding a proportion, written as a decimal number, a
' percentage or a fraction. CalculateValue parses the text into a number between 0 and 1 and
' reports the first problem as a German message. GetValueErrorMessage runs it after the base
' string checks, and NumericValue gives the parsed number to callers. The SQL Server check adds
' only a character and length pattern, leaving full parsing to CalculateValue.
Option Strict On
Option Explicit On

Imports System.Text

Imports MiraRex.ApplicationCreator.Tables
Imports MiraRex.Configuration

Namespace FieldTypes
    Partial Public Class FractionOrPercentStringField
        Inherits StringField

        ''' <summary>
        ''' The stored minimum length is fixed at 1; only the maximum is configurable.
        ''' </summary>
        Public Sub New(name As String, isNullable As Boolean, maxLength As Integer)
            MyBase.New(name, isNullable, 1, maxLength)
        End Sub

        ''' <summary>
        ''' Spaces are removed for display, although CalculateValue rejects any value that contains
        ''' them.
        ''' </summary>
        Public Overrides Function FormatValue(transaction As IDbTransaction, ignoreArbitraryRestrictions As Boolean, value As Object) As String
            If value Is Nothing OrElse Convert.IsDBNull(value) Then
                Return String.Empty
            Else
                Return value.ToString().Replace(" ", String.Empty)
            End If
        End Function

        ''' <summary>
        ''' Results come back through the ByRef parameters. numericValue is meaningful only when
        ''' errorMessage ends empty, and every path assigns errorMessage, so the caller's starting
        ''' value is overwritten.
        ''' </summary>
        Private Sub CalculateValue(stringValue As String, ByRef numericValue As Double, ByRef errorMessage As String)
            If stringValue.Contains(" ") Then
                errorMessage = "Im Feld " & FriendlyName & " sind keine Leerschritte zulässig."
                Return
            End If
            Dim slashIndex As Integer = stringValue.IndexOf("/")
            ' Without a slash, a trailing percent sign divides by 100, so "50%" gives 0.5;
            ' Double.TryParse uses the current culture, which decides whether comma or point
            ' separates decimals.
            If slashIndex < 0 Then
                If stringValue.EndsWith("%") Then
                    Dim percentValue As Double
                    If Double.TryParse(stringValue.Substring(0, stringValue.Length - 1), percentValue) Then
                        numericValue = percentValue / 100
                        errorMessage = String.Empty
                    Else
                        errorMessage = String.Format("Bei Angabe einer Prozentzahl im Feld {0} muss vor dem Prozentzeichen eine gültige Zahl stehen.", FriendlyName)
                    End If
                ElseIf Double.TryParse(stringValue, numericValue) Then
                    errorMessage = String.Empty
                    ' A plain number above 1 is read as a percentage, so "50" gives 0.5 while "1"
                    ' stays 1, and "150" becomes 1.5 and fails the final range check.
                    If numericValue > 1 Then
                        numericValue = numericValue / 100
                    End If
                Else
                    errorMessage = String.Format("Werte im Feld {0} müssen als Zahl (z. B. '0,5'), Prozentzahl (z. B. '50%') oder Bruch (z. B. '1/2') angegeben werden.", FriendlyName)
                End If
            Else
                ' The text is split at the first slash, so "1/4" gives 0.25, while "1/2/3" fails
                ' because "2/3" does not parse as a denominator.
                Dim numerator As Double
                If Not Double.TryParse(stringValue.Substring(0, slashIndex), numerator) Then
                    errorMessage = String.Format("Bei Angabe eines Bruchs im Feld {0} muss vor dem Divisionszeichen eine gültige Zahl stehen.", FriendlyName)
                Else
                    Dim denominator As Double
                    If Not Double.TryParse(stringValue.Substring(slashIndex + 1), denominator) Then
                        errorMessage = String.Format("Bei Angabe eines Bruchs im Feld {0} muss nach dem Divisionszeichen eine gültige Zahl stehen.", FriendlyName)
                    ElseIf denominator = 0 Then
                        errorMessage = String.Format("Bei Angabe eines Bruchs im Feld {0} darf nach dem Divisionszeichen nicht die Zahl 0 stehen.", FriendlyName)
                    Else
                        numericValue = numerator / denominator
                        errorMessage = String.Empty
                    End If
                End If
            End If
            ' The range check runs only after successful parsing; for example "3/2" gives 1.5 and
            ' "-10%" gives -0.1, and both are rejected.
            If errorMessage.Length = 0 And (numericValue < 0 Or numericValue > 1) Then
                errorMessage = String.Format("Der Wert im Feld {0} muss als Zahl zwischen 0 und 1 bzw. 0% und 100% ausgewertet werden können.", FriendlyName)
            End If
        End Sub

        Public Overrides Function GetValueErrorMessage(value As Object) As String
            Dim result As String = MyBase.GetValueErrorMessage(value)
            Dim calculatedValue As Double
            ' Parsing runs only when the base checks passed and the value is not DBNull, so a base
            ' message takes precedence.
            If result.Length = 0 AndAlso Not Convert.IsDBNull(value) Then
                CalculateValue(DirectCast(value, String), calculatedValue, result)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Returns -1 for any invalid text; since valid results lie between 0 and 1, callers can
        ''' tell a failure from a value.
        ''' </summary>
        Public Function NumericValue(stringValue As String) As Double
            Dim calculatedValue As Double
            Dim errorMessage As String = String.Empty
            CalculateValue(stringValue, calculatedValue, errorMessage)
            If errorMessage.Length = 0 Then
                Return calculatedValue
            Else
                Return -1
            End If
        End Function

        ''' <summary>
        ''' Adds one OR group: IS NULL for nullable fields, plus one LIKE pattern per allowed
        ''' length, each position limited to digits, comma, point, slash or percent sign. With
        ''' MinLength 1 and MaxLength 3 the group holds patterns of one, two and three bracket
        ''' classes. Each pass extends the pattern by one class and emits it once the length reaches
        ''' MinLength.
        ''' </summary>
        Public Overrides Sub AddSqlServerCheckExpression(conditionBuilder As ConditionBuilder, serverFieldName As String)
            MyBase.AddSqlServerCheckExpression(conditionBuilder, serverFieldName)
            Dim pattern As New StringBuilder()
            Dim lengthConditions As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
            If IsNullable Then
                lengthConditions.AddExpression(String.Format("{0} IS NULL", serverFieldName))
            End If
            For length As Integer = 1 To MaxLength
                pattern.Append("[0123456789,./%]")
                If length >= MinLength Then
                    lengthConditions.AddExpression(String.Format("{0} LIKE N'{1}'", serverFieldName, pattern.ToString()))
                End If
            Next
            conditionBuilder.AddExpression(lengthConditions.ToString())
        End Sub
    End Class
End Namespace
