' Base class for float fields that hold a coordinate in decimal degrees, shown with six decimals.
' TryParse reads free text in either decimal notation or degrees-minutes-seconds notation. It uses
' a character reader and small helpers that skip spaces, consume one symbol, or read an unsigned
' number. FormatAsDegreesMinutesSeconds turns a value back into D° M' S" text. The allowed range
' comes from the subclasses through the constructor.
Imports System
Imports System.Globalization
Imports System.Text
Imports MiraRex.Utilities
Imports MiraRex.Utilities.Compiler

Namespace FieldTypes

  Public MustInherit Class GeographicalCoordinateFieldBase
    Inherits FloatField

    Protected Sub New(ByVal name As String, ByVal isNullable As Boolean,
                      ByVal minValue As Double, ByVal maxValue As Double)
      MyBase.New(name, isNullable, minValue, maxValue)
      Me.FormatString = "N6"
    End Sub


    Private Shared Sub SkipWhiteSpace(ByVal reader As StringReader)
      ' Only plain spaces are skipped; tabs and other whitespace count as content.
      While reader.CurrentChar = " "
        reader.NextChar()
      End While
    End Sub

    Private Shared Function SymbolFound(ByVal reader As StringReader, ByVal symbol As Char) As Boolean
      SkipWhiteSpace(reader)
      ' The symbol is consumed only on a match. Otherwise the reader stays just after the skipped
      ' spaces.
      If reader.CurrentChar = symbol Then
        reader.NextChar()
        Return True
      Else
        Return False
      End If
    End Function

    Private Shared Function ReadDouble(ByVal reader As StringReader, ByRef value As Double) As Boolean
      SkipWhiteSpace(reader)

      Dim text As New StringBuilder()
      ' Reads digits with at most one separator. Both "." and "," become "." before the
      ' invariant-culture parse, so "12,5" and "12.5" both give 12.5. No sign is read here, and
      ' empty text makes the parse fail.
      While Char.IsDigit(reader.CurrentChar)
        text.Append(reader.CurrentChar)
        reader.NextChar()
      End While
      If reader.CurrentChar = "."c OrElse reader.CurrentChar = ","c Then
        text.Append("."c)
        reader.NextChar()

        While Char.IsDigit(reader.CurrentChar)
          text.Append(reader.CurrentChar)
          reader.NextChar()
        End While
      End If

      Return Double.TryParse(text.ToString(),
                             NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint,
                             CultureInfo.InvariantCulture,
                             value)
    End Function

    Public Shared Function TryParse(ByVal text As String, ByRef value As Double) As Boolean
      If text Is Nothing Then
        ' Null input throws instead of returning False.
        Throw New ArgumentNullException("text")
      End If

      Dim reader As New StringReader(text)
      SkipWhiteSpace(reader)

      Dim negative As Boolean
      ' A single leading sign is read here and applied only at the end, to the whole
      ' degree-minute-second total.
      If reader.CurrentChar = "-"c Or reader.CurrentChar = "+"c Then
        negative = reader.CurrentChar = "-"c
        reader.NextChar()
      End If

      Dim current As Double
      ' The first number is the degrees, limited to 0 through 360. If no degree sign follows, that
      ' number is the whole value; "12°" with nothing after it also parses as 12.
      If ReadDouble(reader, current) AndAlso current >= 0 AndAlso current <= 360 Then

        Dim result As Double = current

        If SymbolFound(reader, "°"c) AndAlso ReadDouble(reader, current) Then
          If current >= 0 And current < 60 Then
            ' After the degrees, a number followed by a double quote or by two apostrophes counts
            ' as seconds. A number followed by one apostrophe counts as minutes. For example, 12°
            ' 30' 15" gives 12 + 30/60 + 15/3600 = 12.504166...
            If SymbolFound(reader, Chr(34)) Then
              result += current / 3600

            ElseIf SymbolFound(reader, "'"c) Then
              If SymbolFound(reader, "'"c) Then
                result += current / 3600

              Else
                result += current / 60

                ' Seconds after the minutes are optional. If they are given, they must be below 60
                ' and be closed by a double quote or by two apostrophes.
                If ReadDouble(reader, current) Then
                  If current >= 0 AndAlso current < 60 AndAlso
                     (SymbolFound(reader, Chr(34)) OrElse (SymbolFound(reader, "'"c) AndAlso SymbolFound(reader, "'"c))) Then
                    result += current / 3600
                  Else
                    Return False
                  End If
                End If

              End If
            Else
              Return False
            End If

          Else
            Return False
          End If
        End If

        SkipWhiteSpace(reader)
        ' A current character of Nothing is taken as the end of the text, so any trailing
        ' characters make the parse fail. The value is written only on success.
        If reader.CurrentChar = Nothing Then
          If negative Then
            value = -result
          Else
            value = result
          End If
          Return True
        End If

      End If

      Return False
    End Function

    Public Shared Function FormatAsDegreesMinutesSeconds(ByVal value As Double, ByVal decimalDigitsForSeconds As Integer, ByVal provider As IFormatProvider) As String
      ' The limit of 15 matches the largest digit count that Math.Round accepts.
      If decimalDigitsForSeconds < 0 OrElse decimalDigitsForSeconds > 15 Then
        Throw New ArgumentOutOfRangeException("decimalDigitsForSeconds", "decimalDigitsForSeconds must be between 0 and 15.")
      End If
      If provider Is Nothing Then
        Throw New ArgumentNullException("provider")
      End If

      Dim result As New StringBuilder()
      ' The sign is written once, and the rest of the method works on the magnitude.
      If value < 0 Then
        result.Append("-")
        value = -value
      End If

      Dim [integer] As Double
      [integer] = Math.Truncate(value)

      ' The fraction is multiplied by 60 at each step: 12.504166... gives 30.25 minutes, which
      ' becomes 30 minutes and then 0.25 * 60 = 15 seconds. Seconds that round to 60 carry over.
      value = (value - [integer]) * 60
      Dim minutes As Double = Math.Truncate(value)
      value = Math.Round((value - minutes) * 60, decimalDigitsForSeconds, MidpointRounding.AwayFromZero)
      ' Example with 0 digits: 12.99999 gives 59 minutes and 59.964 seconds. The seconds round to
      ' 60, so the result carries over to 13° 0' 0".
      If value >= 60 Then
        value = 0
        minutes += 1
        If minutes >= 60 Then
          minutes = 0
          [integer] += 1
        End If
      End If

      ' Degrees and minutes are written as whole numbers. The seconds use the N format with the
      ' requested number of decimals in the given culture.
      result.Append([integer].ToString("0", provider))
      result.Append("° ")
      result.Append(minutes.ToString("0", provider))
      result.Append("' ")

      result.Append(value.ToString("N" & decimalDigitsForSeconds.ToString(CultureInfo.InvariantCulture), provider))
      result.Append(Chr(34))

      Return result.ToString()
    End Function

    Public Shared Function FormatAsDegreesMinutesSeconds(ByVal value As Double, ByVal decimalDigitsForSeconds As Integer) As String
      ' Uses the current culture, so the decimal separator of the seconds follows the user's
      ' settings.
      Return GeographicalCoordinateFieldBase.FormatAsDegreesMinutesSeconds(value, decimalDigitsForSeconds, CultureInfo.CurrentCulture)
    End Function

    Public Shared Function FormatAsDegreesMinutesSeconds(ByVal value As Double) As String
      ' The default is four decimal places for the seconds.
      Return GeographicalCoordinateFieldBase.FormatAsDegreesMinutesSeconds(value, 4, CultureInfo.CurrentCulture)
    End Function

  End Class

End Namespace
