Imports System.Globalization
Imports System.Text
Imports MiraRex.Utilities
Imports MiraRex.Utilities.Compiler

Namespace FieldTypes

  ''' <summary>
  '''   Provides the base functionality for fields holding geographical
  '''   coordinates.
  ''' </summary>
  ''' <remarks>
  '''   <para>
  '''     The coordinates are stored as a float value. The format string
  '''     (<see cref="FloatField.FormatString" />) is set to "N6".
  '''   </para>
  ''' </remarks>
  '''
  Public MustInherit Class GeographicalCoordinateFieldBase

    Inherits FloatField


    ' Creates a new instance of the GeographicalCoordinateFieldBase class.

    Protected Sub New(
        ByVal name As String, ByVal isNullable As Boolean,
        ByVal minValue As Double, ByVal maxValue As Double)

      MyBase.New(name, isNullable, minValue, maxValue)

      ' Six decimals of a degree, which is roughly 0.1 m along a meridian.
      Me.FormatString = "N6"

    End Sub


    ' Skips over any white-space characters and advances the reader to the
    ' next non-white-space character.

    Private Shared Sub SkipWhiteSpace(ByVal reader As StringReader)
      ' Only spaces are skipped; tabs stop the loop. TryParse treats vbNullChar as the end of the
      ' text.
      While CStr(reader.CurrentChar) = " "
        reader.NextChar()
      End While
    End Sub


    ' Checks whether the reader is currently at the specified character.  If
    ' so, it returns True and advances the reader to the next non-white-
    ' space character.  Otherwise, it returns False.

    Private Shared Function SymbolFound(ByVal reader As StringReader, ByVal symbol As Char) As Boolean
      SkipWhiteSpace(reader)
      ' Only the symbol itself is consumed. Any following spaces are skipped by the next read.
      If reader.CurrentChar = symbol Then
        reader.NextChar()
        Return True
      Else
        Return False
      End If
    End Function


    ' Reads a number from the reader, leaving it to indicate the first
    ' character after the number.  It returns True if a number was found.
    '
    ' Leading white-space characters are skipped.  A period or a comma is
    ' accepted as decimal separator.

    Private Shared Function ReadDouble(ByVal reader As StringReader, ByRef value As Double) As Boolean
      SkipWhiteSpace(reader)
      Dim number As StringBuilder = New StringBuilder()
      ' No sign is read here; TryParse handles it once at the start. A comma is turned into a
      ' period, so "7,5" and "7.5" both parse as 7.5. Group separators are not accepted.
      While Char.IsDigit(reader.CurrentChar)
        number.Append(reader.CurrentChar)
        reader.NextChar()
      End While

      If reader.CurrentChar = "."c OrElse reader.CurrentChar = ","c Then
        number.Append("."c)
        reader.NextChar()
      End If

      While Char.IsDigit(reader.CurrentChar)
        number.Append(reader.CurrentChar)
        reader.NextChar()
      End While

      Return Double.TryParse(number.ToString(), NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint,
          CultureInfo.InvariantCulture, value)

    End Function


    ' Reads a number of degrees, optionally followed by minutes and seconds,
    ' from the given text. If successful, it stores the number of decimal
    ' degrees in value and returns True; otherwise, it returns False.

    Public Shared Function TryParse(
        ByVal text As String, ByRef value As Double) As Boolean
      If text Is Nothing Then
        Throw New ArgumentNullException("text")
      End If

      Dim reader As StringReader = New StringReader(text)
      Dim negative As Boolean
      Dim number As Double
      Dim decimalDegrees As Double

      SkipWhiteSpace(reader)

      ' "+" is accepted and ignored. "-" negates the final result, including minutes and seconds.
      If reader.CurrentChar = "-"c Or reader.CurrentChar = "+"c Then
        negative = (reader.CurrentChar = "-"c)
        reader.NextChar()
      End If

      ' Degrees are limited to 0 to 360 here, independently of the minimum and maximum passed to
      ' the constructor.
      If ReadDouble(reader, number) AndAlso number >= 0 AndAlso number <= 360.0 Then
        decimalDegrees = number

        ' Accepted forms include "7.5" (7.5), "7° 30'" (7.5), "7° 30' 36"" (7 + 0.5 + 0.01 = 7.51)
        ' and "7° 36"" (7.01). Two apostrophes may stand for the seconds mark.
        If SymbolFound(reader, "°"c) Then
          If ReadDouble(reader, number) Then
            ' Minutes and seconds must satisfy 0 <= n < 60. For example, "7° 60'" is rejected.
            If (number >= 0 And number < 60) Then
              If SymbolFound(reader, """"c) Then
                decimalDegrees += number / 3600.0
              ElseIf SymbolFound(reader, "'"c) Then
                If SymbolFound(reader, "'"c) Then
                  decimalDegrees += number / 3600.0
                Else
                  decimalDegrees += number / 60.0

                  ' A number after the minutes must carry a seconds mark. For example, "7° 30' 36"
                  ' without a mark is rejected.
                  If ReadDouble(reader, number) Then
                    If number >= 0 AndAlso number < 60 AndAlso
                        (SymbolFound(reader, """"c) OrElse (SymbolFound(reader, "'"c) AndAlso SymbolFound(reader, "'"c))) Then
                      decimalDegrees += number / 3600.0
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
        End If

        SkipWhiteSpace(reader)

        ' Any text left over rejects the input. For example, "7.5 E" gives False, and value is
        ' left unchanged.
        If reader.CurrentChar = vbNullChar Then
          If negative Then
            value = -decimalDegrees
          Else
            value = decimalDegrees
          End If

          Return True
        End If
      End If

      Return False
    End Function


    ' Takes the given geographical coordinate in decimal degrees format and
    ' converts it to degree-minute-second format.

    Public Shared Function FormatAsDegreesMinutesSeconds(ByVal value As Double, ByVal decimalDigitsForSeconds As Integer, ByVal provider As IFormatProvider) As String
      Dim result As StringBuilder
      Dim number As Double

      ' The bound is checked because the digit count is built into an "N" format string.
      If decimalDigitsForSeconds < 0 OrElse
          decimalDigitsForSeconds > 15 Then
        Throw New ArgumentOutOfRangeException(
            "decimalDigitsForSeconds", "decimalDigitsForSeconds must be " &
            "between 0 and 15.")
      End If

      If provider Is Nothing Then
        Throw New ArgumentNullException("provider")
      End If

      result = New StringBuilder()

      ' Working on the magnitude makes the truncation below go toward zero. The sign is written
      ' once, in front.
      If value < 0 Then
        result.Append("-")
        value = -value
      End If

      ' For example, -7.5 gives "-7° 30' 0.0000"" with 4 digits in the invariant culture. Only the
      ' seconds carry decimals.
      number = Math.Truncate(value)
      value = (value - number) * 60.0
      Dim minutes As Double = Math.Truncate(value)
      Dim seconds As Double = Math.Round((value - minutes) * 60.0, decimalDigitsForSeconds, MidpointRounding.AwayFromZero)

      If seconds >= 60.0 Then
        seconds = 0.0
        minutes += 1.0
        If minutes >= 60.0 Then
          minutes = 0.0
          number += 1.0
        End If
      End If

      result.Append(number.ToString("0", provider))
      result.Append("° ")

      result.Append(minutes.ToString("0", provider))
      result.Append("' ")

      result.Append(seconds.ToString("N" & decimalDigitsForSeconds.ToString(CultureInfo.InvariantCulture), provider))
      result.Append(""""c)

      Return result.ToString()
    End Function

    Public Shared Function FormatAsDegreesMinutesSeconds(
        ByVal value As Double, ByVal decimalDigitsForSeconds As Integer) As String

      ' Formats with the current culture, so the decimal separator follows the user's settings.
      Return FormatAsDegreesMinutesSeconds(value, decimalDigitsForSeconds, CultureInfo.CurrentCulture)

    End Function

    Public Shared Function FormatAsDegreesMinutesSeconds(ByVal value As Double) As String

      ' Defaults to 4 decimal digits for the seconds.
      Return FormatAsDegreesMinutesSeconds(value, 4, CultureInfo.CurrentCulture)

    End Function

  End Class

  ''' <summary>
  '''   Stores a geographical longitude value in the database.
  ''' </summary>
  ''' <remarks>
  '''   <para>
  '''     The longitude value is expressed in decimal degrees.
  '''   </para>
  '''   <para>
  '''     This is the same as <see
  '''     cref="GeographicalCoordinateFieldBase" />, except that the minimum
  '''     value is -180 and the maximum value is 180, unless the field is
  '''     limited to the area of Germany.
  '''   </para>
  ''' </remarks>
  '''
  Public Class GeographicalLongitudeField

    Inherits GeographicalCoordinateFieldBase


    ''' <summary>
    '''   Creates a new instance of the <see
    '''   cref="GeographicalLongitudeField" /> class.
    ''' </summary>
    '''
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
      ' The full longitude range of -180 to 180 degrees.
      MyBase.New(name, isNullable, -180.0, 180.0)
    End Sub


    Public Sub New(
        ByVal name As String, ByVal isNullable As Boolean,
        ByVal limitToGermany As Boolean)

      ' Limiting to Germany narrows the range to 5 to 15 degrees.
      MyBase.New(
          name, isNullable, LogicFunctions.IIf(limitToGermany, 5.0, -180.0),
          LogicFunctions.IIf(limitToGermany, 15.0, 180.0))

    End Sub

  End Class

End Namespace
