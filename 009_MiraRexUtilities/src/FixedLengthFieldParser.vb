Imports System
Imports System.Globalization
Imports System.Runtime.Serialization
Imports Microsoft.VisualBasic

''' <summary>Parse fixed length fields on a single line from a text file.</summary>
Public Class FixedLengthFieldParser
    ''' <summary>
    ''' The line being parsed. It is never null, because both constructors and the Line setter
    ''' reject null.
    ''' </summary>
    Private myLine As String
    ''' <summary>
    ''' Zero-based position of the next unread character. It moves forward only when a field is
    ''' read successfully, and goes back to 0 only when Line is set.
    ''' </summary>
    Private myCurrentIndex As Integer
    ''' <summary>
    ''' NumberStyles.Any accepts leading and trailing signs, currency symbols, thousands
    ''' separators, parentheses, a decimal point and an exponent. It does not accept hex.
    ''' </summary>
    Private myNumberStyles As NumberStyles = NumberStyles.Any
    Private myDateTimeStyles As DateTimeStyles = DateTimeStyles.None
    ''' <summary>
    ''' With the default CurrentCulture, separators and date formats follow the regional
    ''' settings of the running machine, so the same file can parse differently on different
    ''' machines.
    ''' </summary>
    Private myFormatProvider As IFormatProvider = CultureInfo.CurrentCulture

    ''' <summary>Constructor with no line specified.</summary>
    Public Sub New()
        ' With an empty line every Get method throws and AtEnd is True until Line is set.
        myLine = String.Empty
    End Sub

    ''' <summary>Constructor with a line.</summary>
    ''' <param name="line">String with line to parse fields out of.</param>
    Public Sub New(ByVal line As String)
        ' Null is rejected here so that every member can read myLine.Length without a null
        ' check.
        If line Is Nothing Then Throw New ArgumentNullException("line")
        myLine = line
    End Sub

    ''' <summary>The NumberStyles this FixedLengthFieldParser will use to parse numbers.</summary>
    ''' <value>Any NumberStyles value.  Default is NumberStyles.Any.</value>
    Public Property NumberStyles() As NumberStyles
        Get
            Return myNumberStyles
        End Get

        Set(ByVal value As NumberStyles)
            myNumberStyles = value
        End Set
    End Property

    ''' <summary>The DateTimeStyles used by this FixedLengthFieldParser to parse dates and times.</summary>
    ''' <value>Any DateTimeStyles value.  Default is DateTimeStyles.None.</value>
    Public Property DateTimeStyles() As DateTimeStyles
        Get
            Return myDateTimeStyles
        End Get

        Set(ByVal value As DateTimeStyles)
            myDateTimeStyles = value
        End Set
    End Property

    ''' <summary>Format provider to use when calling Parse methods.  Default is CultureInfo.CurrentCulture.</summary>
    ''' <value>An object derived from IFormatProvider.  May not be null.</value>
    ''' <exception cref="System.ArgumentNullException">FormatProvider can not be set to null.</exception>
    ''' <remarks>Will generally be a System.Globalization.CultureInfo object.</remarks>
    Public Property FormatProvider() As IFormatProvider
        Get
            Return myFormatProvider
        End Get

        Set(ByVal value As IFormatProvider)
            ' Null is rejected so the Parse calls always receive a provider.
            If value Is Nothing Then Throw New ArgumentNullException("FormatProvider")
            myFormatProvider = value
        End Set
    End Property

    ''' <summary>Sets the entire line that fixed length fields will be parsed out of.</summary>
    ''' <value>String with new line, may not be null.</value>
    ''' <remarks>Setting Line resets the current parser index to 0.</remarks>
    Public Property Line() As String
        Get
            Return myLine
        End Get

        Set(ByVal value As String)
            If value Is Nothing Then Throw New ArgumentNullException("line")
            myLine = value
            ' Setting a new line restarts parsing at its first character, so one parser can be
            ' reused across lines.
            myCurrentIndex = 0
        End Set
    End Property

    ''' <summary>CurrentIndex of the FixedLengthFieldParser.</summary>
    ''' <value>Zero based index of the next character that will be parsed by the FixedLengthFieldParser.</value>
    Public ReadOnly Property CurrentIndex() As Integer
        Get
            Return myCurrentIndex
        End Get
    End Property

    ''' <summary>Gets a character field out of the line.</summary>
    ''' <returns>Returns the next character in the input stream and increments the current index.</returns>
    Public Function GetChar() As Char
        ' The length is checked before reading, so an exhausted line gives a
        ' FixedLengthFieldFormatException rather than an index error from Chars.
        If myCurrentIndex >= myLine.Length Then Throw New FixedLengthFieldFormatException(String.Format(CultureInfo.CurrentCulture, "Expected 1 more character at index {0:N0} in line '{1}'.", myCurrentIndex, Line))
        ' The character is returned as it is, without trimming, so a space is a valid result.
        GetChar = myLine.Chars(myCurrentIndex)
        myCurrentIndex += 1
    End Function

    ''' <summary>Gets a string field out of the line of specified length.</summary>
    ''' <param name="length">Length of string field to retrieve.  Must be greater than 0.</param>
    ''' <returns>Returns the string with the leading and trailing spaces trimmed.</returns>
    Public Function GetString(ByVal length As Integer) As String
        ' Zero or negative lengths are treated as caller errors, not as format errors in the
        ' data.
        If length <= 0 Then Throw New ArgumentOutOfRangeException("length", "length must be greater than 0.")
        ' Example: with a 10-character line, index 8 and length 3, the sum 11 is past the end,
        ' so this throws and the index stays at 8.
        If myCurrentIndex + length > myLine.Length Then Throw New FixedLengthFieldFormatException(String.Format(CultureInfo.CurrentCulture, "Expected {0:N0} more characters at index {1:N0} in line '{2}'.", length, myCurrentIndex, Line))
        ' Trim removes whitespace padding from both ends. A field that is entirely blank comes
        ' back as an empty string, and the numeric and date parsers reject an empty string.
        GetString = myLine.Substring(myCurrentIndex, length).Trim()
        ' The index advances only after both checks pass, so a rejected field leaves the
        ' position unchanged.
        myCurrentIndex += length
    End Function


    ''' <summary>Moves the index back to the start of a field that could not be parsed and
    ''' raises a FixedLengthFieldFormatException naming what was expected there.</summary>
    Private Sub ThrowNotParsed(ByVal fieldStart As Integer, ByVal expected As String)
        myCurrentIndex = fieldStart
        Throw New FixedLengthFieldFormatException(String.Format(CultureInfo.CurrentCulture, "Expected {0} at index {1:N0} in line '{2}'.", expected, fieldStart, Line))
    End Sub

    ''' <summary>Gets an integer field of specified length.</summary>
    ''' <param name="length">Length of the integer field to retrieve.  Must be greater than 0.</param>
    ''' <param name="minValue">Minimum valid value for the integer field.</param>
    ''' <param name="maxValue">Maximum valid value for the integer field.</param>
    ''' <returns>Value of the integer field.  If the field is not an integer or is out of range a 
    ''' FixedLengthFieldFormatException will be thrown.</returns>
    ''' <exception cref="System.ArgumentOutOfRangeException">length must be greater than 0.</exception>
    Public Function GetInteger(ByVal length As Integer, ByVal minValue As Integer, ByVal maxValue As Integer) As Integer
        ' GetString moves the index past the field before the value is parsed or range
        ' checked, so the start is kept here for the error message.
        Dim fieldStart As Integer = myCurrentIndex
        ' Any text the TryParse call rejects, including a blank field, moves the index back to
        ' the start of the field and raises a FixedLengthFieldFormatException.
        Dim value As Integer
        If Not Int32.TryParse(GetString(length), myNumberStyles, myFormatProvider, value) Then ThrowNotParsed(fieldStart, "an integer")
        GetInteger = value
        ' Both bounds are inclusive, so a value equal to minValue or maxValue is accepted.
        If GetInteger < minValue OrElse GetInteger > maxValue Then Throw New FixedLengthFieldFormatException(String.Format(CultureInfo.CurrentCulture, "Integer {0:N0} found at index {1:N0} is not in the valid range from {2:N0} to {3:N0}.", GetInteger, fieldStart, minValue, maxValue))
    End Function

    ''' <summary>Gets an integer field of specified length.</summary>
    ''' <param name="length">Length of the integer field to retrieve.  Must be greater than 0.</param>
    ''' <param name="minValue">Minimum valid value for the integer field.</param>
    ''' <returns>Value of the integer field.  If the field is not an integer or is out of range a 
    ''' FixedLengthFieldFormatException will be thrown.</returns>
    ''' <exception cref="System.ArgumentOutOfRangeException">length must be greater than 0.</exception>
    Public Function GetInteger(ByVal length As Integer, ByVal minValue As Integer) As Integer
        ' Passing Int32.MaxValue as the upper bound means only the lower bound is checked.
        Return GetInteger(length, minValue, Int32.MaxValue)
    End Function

    ''' <summary>Gets an integer field of specified length.</summary>
    ''' <param name="length">Length of the integer field to retrieve.  Must be greater than 0.</param>
    ''' <returns>Value of the integer field.  If the field is not an integer or is out of range a 
    ''' FixedLengthFieldFormatException will be thrown.</returns>
    ''' <exception cref="System.ArgumentOutOfRangeException">length must be greater than 0.</exception>
    Public Function GetInteger(ByVal length As Integer) As Integer
        ' The full Int32 range means only parsing can fail; the range check never throws.
        Return GetInteger(length, Int32.MinValue, Int32.MaxValue)
    End Function

    ''' <summary>Gets a long field of specified length.</summary>
    ''' <param name="length">Length of the long field to retrieve.  Must be greater than 0.</param>
    ''' <param name="minValue">Minimum valid value for the long field.</param>
    ''' <param name="maxValue">Maximum valid value for the long field.</param>
    ''' <returns>Value of the long field.  If the field is not a long or is out of range a 
    ''' FixedLengthFieldFormatException will be thrown.</returns>
    ''' <exception cref="System.ArgumentOutOfRangeException">length must be greater than 0.</exception>
    Public Function GetLong(ByVal length As Integer, ByVal minValue As Long, ByVal maxValue As Long) As Long
        ' The start is captured before GetString advances, as in GetInteger.
        Dim fieldStart As Integer = myCurrentIndex
        ' Text that TryParse rejects, including a blank field or a value outside the Long range,
        ' moves the index back to the start of the field, as in GetInteger.
        Dim value As Long
        If Not Long.TryParse(GetString(length), myNumberStyles, myFormatProvider, value) Then ThrowNotParsed(fieldStart, "a long integer")
        GetLong = value
        If GetLong < minValue OrElse GetLong > maxValue Then Throw New FixedLengthFieldFormatException(String.Format(CultureInfo.CurrentCulture, "Long integer {0:N0} found at index {1:N0} is not in the valid range from {2:N0} to {3:N0}.", GetLong, fieldStart, minValue, maxValue))
    End Function

    ''' <summary>Gets a long field of specified length.</summary>
    ''' <param name="length">Length of the long field to retrieve.  Must be greater than 0.</param>
    ''' <param name="minValue">Minimum valid value for the long field.</param>
    ''' <returns>Value of the long field.  If the field is not a long or is out of range a 
    ''' FixedLengthFieldFormatException will be thrown.</returns>
    ''' <exception cref="System.ArgumentOutOfRangeException">length must be greater than 0.</exception>
    Public Function GetLong(ByVal length As Integer, ByVal minValue As Long) As Long
        Return GetLong(length, minValue, Long.MaxValue)
    End Function

    ''' <summary>Gets a long field of specified length.</summary>
    ''' <param name="length">Length of the long field to retrieve.  Must be greater than 0.</param>
    ''' <returns>Value of the long field.  If the field is not a long or is out of range a 
    ''' FixedLengthFieldFormatException will be thrown.</returns>
    ''' <exception cref="System.ArgumentOutOfRangeException">length must be greater than 0.</exception>
    Public Function GetLong(ByVal length As Integer) As Long
        Return GetLong(length, Long.MinValue, Long.MaxValue)
    End Function

    ''' <summary>Gets a decimal field of specified length.</summary>
    ''' <param name="length">Length of the decimal field to retrieve.  Must be greater than 0.</param>
    ''' <param name="minValue">Minimum valid value for the decimal field.</param>
    ''' <param name="maxValue">Maximum valid value for the decimal field.</param>
    ''' <returns>Value of the decimal field.  If the field is not a decimal or is out of range a 
    ''' FixedLengthFieldFormatException will be thrown.</returns>
    ''' <exception cref="System.ArgumentOutOfRangeException">length must be greater than 0.</exception>
    Public Function GetDecimal(ByVal length As Integer, ByVal minValue As Decimal, ByVal maxValue As Decimal) As Decimal
        ' The start is captured before GetString advances, as in GetInteger.
        Dim fieldStart As Integer = myCurrentIndex
        Dim value As Decimal
        If Not Decimal.TryParse(GetString(length), myNumberStyles, myFormatProvider, value) Then ThrowNotParsed(fieldStart, "a decimal")
        GetDecimal = value
        If GetDecimal < minValue OrElse GetDecimal > maxValue Then Throw New FixedLengthFieldFormatException(String.Format(CultureInfo.CurrentCulture, "Decimal {0:N0} found at index {1:N0} is not in the valid range from {2:N0} to {3:N0}.", GetDecimal, fieldStart, minValue, maxValue))
    End Function

    ''' <summary>Gets a decimal field of specified length.</summary>
    ''' <param name="length">Length of the decimal field to retrieve.  Must be greater than 0.</param>
    ''' <param name="minValue">Minimum valid value for the decimal field.</param>
    ''' <returns>Value of the decimal field.  If the field is not a decimal or is out of range a 
    ''' FixedLengthFieldFormatException will be thrown.</returns>
    ''' <exception cref="System.ArgumentOutOfRangeException">length must be greater than 0.</exception>
    Public Function GetDecimal(ByVal length As Integer, ByVal minValue As Decimal) As Decimal
        Return GetDecimal(length, minValue, Decimal.MaxValue)
    End Function

    ''' <summary>Gets a decimal field of specified length.</summary>
    ''' <param name="length">Length of the decimal field to retrieve.  Must be greater than 0.</param>
    ''' <returns>Value of the decimal field.  If the field is not a decimal or is out of range a 
    ''' FixedLengthFieldFormatException will be thrown.</returns>
    ''' <exception cref="System.ArgumentOutOfRangeException">length must be greater than 0.</exception>
    Public Function GetDecimal(ByVal length As Integer) As Decimal
        Return GetDecimal(length, Decimal.MinValue, Decimal.MaxValue)
    End Function

    ''' <summary>Gets a single field of specified length.</summary>
    ''' <param name="length">Length of the single field to retrieve.  Must be greater than 0.</param>
    ''' <param name="minValue">Minimum valid value for the single field.</param>
    ''' <param name="maxValue">Maximum valid value for the single field.</param>
    ''' <returns>Value of the single field.  If the field is not a single or is out of range a 
    ''' FixedLengthFieldFormatException will be thrown.</returns>
    ''' <exception cref="System.ArgumentOutOfRangeException">length must be greater than 0.</exception>
    Public Function GetSingle(ByVal length As Integer, ByVal minValue As Single, ByVal maxValue As Single) As Single
        ' The start is captured before GetString advances, as in GetInteger.
        Dim fieldStart As Integer = myCurrentIndex
        Dim value As Single
        If Not Single.TryParse(GetString(length), myNumberStyles, myFormatProvider, value) Then ThrowNotParsed(fieldStart, "a single")
        GetSingle = value
        If GetSingle < minValue OrElse GetSingle > maxValue Then Throw New FixedLengthFieldFormatException(String.Format(CultureInfo.CurrentCulture, "Single {0:N0} found at index {1:N0} is not in the valid range from {2:N0} to {3:N0}.", GetSingle, fieldStart, minValue, maxValue))
    End Function

    ''' <summary>Gets a single field of specified length.</summary>
    ''' <param name="length">Length of the single field to retrieve.  Must be greater than 0.</param>
    ''' <param name="minValue">Minimum valid value for the single field.</param>
    ''' <returns>Value of the single field.  If the field is not a single or is out of range a 
    ''' FixedLengthFieldFormatException will be thrown.</returns>
    ''' <exception cref="System.ArgumentOutOfRangeException">length must be greater than 0.</exception>
    Public Function GetSingle(ByVal length As Integer, ByVal minValue As Single) As Single
        Return GetSingle(length, minValue, Single.MaxValue)
    End Function

    ''' <summary>Gets a single field of specified length.</summary>
    ''' <param name="length">Length of the single field to retrieve.  Must be greater than 0.</param>
    ''' <returns>Value of the single field.  If the field is not a single or is out of range a 
    ''' FixedLengthFieldFormatException will be thrown.</returns>
    ''' <exception cref="System.ArgumentOutOfRangeException">length must be greater than 0.</exception>
    Public Function GetSingle(ByVal length As Integer) As Single
        Return GetSingle(length, Single.MinValue, Single.MaxValue)
    End Function

    ''' <summary>Gets a double field of specified length.</summary>
    ''' <param name="length">Length of the double field to retrieve.  Must be greater than 0.</param>
    ''' <param name="minValue">Minimum valid value for the double field.</param>
    ''' <param name="maxValue">Maximum valid value for the double field.</param>
    ''' <returns>Value of the double field.  If the field is not a double or is out of range a 
    ''' FixedLengthFieldFormatException will be thrown.</returns>
    ''' <exception cref="System.ArgumentOutOfRangeException">length must be greater than 0.</exception>
    Public Function GetDouble(ByVal length As Integer, ByVal minValue As Double, ByVal maxValue As Double) As Double
        ' The start is captured before GetString advances, as in GetInteger.
        Dim fieldStart As Integer = myCurrentIndex
        Dim value As Double
        If Not Double.TryParse(GetString(length), myNumberStyles, myFormatProvider, value) Then ThrowNotParsed(fieldStart, "a double")
        GetDouble = value
        If GetDouble < minValue OrElse GetDouble > maxValue Then Throw New FixedLengthFieldFormatException(String.Format(CultureInfo.CurrentCulture, "Double {0:N0} found at index {1:N0} is not in the valid range from {2:N0} to {3:N0}.", GetDouble, fieldStart, minValue, maxValue))
    End Function

    ''' <summary>Gets a double field of specified length.</summary>
    ''' <param name="length">Length of the double field to retrieve.  Must be greater than 0.</param>
    ''' <param name="minValue">Minimum valid value for the double field.</param>
    ''' <returns>Value of the double field.  If the field is not a double or is out of range a 
    ''' FixedLengthFieldFormatException will be thrown.</returns>
    ''' <exception cref="System.ArgumentOutOfRangeException">length must be greater than 0.</exception>
    Public Function GetDouble(ByVal length As Integer, ByVal minValue As Double) As Double
        Return GetDouble(length, minValue, Double.MaxValue)
    End Function

    ''' <summary>Gets a double field of specified length.</summary>
    ''' <param name="length">Length of the double field to retrieve.  Must be greater than 0.</param>
    ''' <returns>Value of the double field.  If the field is not a double or is out of range a 
    ''' FixedLengthFieldFormatException will be thrown.</returns>
    ''' <exception cref="System.ArgumentOutOfRangeException">length must be greater than 0.</exception>
    Public Function GetDouble(ByVal length As Integer) As Double
        Return GetDouble(length, Double.MinValue, Double.MaxValue)
    End Function

    ''' <summary>Gets a date field of specified length.</summary>
    ''' <param name="length">Length of date field to retrieve.  Must be greater than 0.</param>
    ''' <param name="minValue">Minimum valid value for the date field.</param>
    ''' <param name="maxValue">Maximum valid value for the date field.</param>
    ''' <returns>Value of the date field.  If the field is not a date field or is out of range a 
    ''' FixedLengthFieldFormatException will be thrown.</returns>
    ''' <exception cref="System.ArgumentOutOfRangeException">length must be greater than 0.</exception>
    Public Function GetDateTime(ByVal length As Integer, ByVal minValue As Date, ByVal maxValue As Date) As Date
        ' The start is captured before GetString advances, as in GetInteger.
        Dim fieldStart As Integer = myCurrentIndex
        ' The accepted date and time layouts depend on FormatProvider and DateTimeStyles.
        ' NumberStyles plays no part in parsing dates.
        Dim value As Date
        If Not Date.TryParse(GetString(length), myFormatProvider, myDateTimeStyles, value) Then ThrowNotParsed(fieldStart, "a date")
        GetDateTime = value
        ' Both bounds are inclusive and compare the full value, including its time of day.
        If GetDateTime < minValue OrElse GetDateTime > maxValue Then Throw New FixedLengthFieldFormatException(String.Format(CultureInfo.CurrentCulture, "Date {0} found at index {1:N0} is not in the valid range from {2} to {3}.", GetDateTime, fieldStart, minValue, maxValue))
    End Function

    ''' <summary>Gets a date field of specified length.</summary>
    ''' <param name="length">Length of date field to retrieve.  Must be greater than 0.</param>
    ''' <param name="minValue">Minimum valid value for the date field.</param>
    ''' <returns>Value of the date field.  If the field is not a date field or is out of range a 
    ''' FixedLengthFieldFormatException will be thrown.</returns>
    ''' <exception cref="System.ArgumentOutOfRangeException">length must be greater than 0.</exception>
    Public Function GetDateTime(ByVal length As Integer, ByVal minValue As Date) As Date
        Return GetDateTime(length, minValue, Date.MaxValue)
    End Function

    ''' <summary>Gets a date field of specified length.</summary>
    ''' <param name="length">Length of date field to retrieve.  Must be greater than 0.</param>
    ''' <returns>Value of the date field.  If the field is not a date field or is out of range a 
    ''' FixedLengthFieldFormatException will be thrown.</returns>
    ''' <exception cref="System.ArgumentOutOfRangeException">length must be greater than 0.</exception>
    Public Function GetDateTime(ByVal length As Integer) As Date
        ' Date.MinValue and Date.MaxValue make the range check always pass, so only parsing
        ' can fail.
        Return GetDateTime(length, Date.MinValue, Date.MaxValue)
    End Function

    ''' <summary>Gets a date field formatted YYYYMMDD of length 8.</summary>
    ''' <param name="minValue">Minimum valid value for the date field.</param>
    ''' <param name="maxValue">Maximum valid value for the date field.</param>
    ''' <returns>Value of the date field.  If the field is not a date field or is out of range a 
    ''' FixedLengthFieldFormatException will be thrown.</returns>
    Public Function GetDateYYYYMMDD(ByVal minValue As Date, ByVal maxValue As Date) As Date
        ' GetInteger advances the index three times, so the start of the 8-character field is
        ' kept here for the message.
        Dim fieldStart As Integer = myCurrentIndex
        ' Arguments are evaluated left to right, so year, month and day are read in that order
        ' from consecutive positions. The day is checked only against 1 to 31 here; the Date
        ' constructor itself rejects year 0 and a day past the end of its month, such as day
        ' 31 in a 30-day month.
        Try
            GetDateYYYYMMDD = New Date(GetInteger(4, 0, 9999), GetInteger(2, 1, 12), GetInteger(2, 1, 31))
        Catch ex As ArgumentOutOfRangeException
            Throw New FixedLengthFieldFormatException(String.Format(CultureInfo.CurrentCulture, "Invalid date found at index {0:N0} in line '{1}'.", fieldStart, Line), ex)
        End Try
        If GetDateYYYYMMDD < minValue OrElse GetDateYYYYMMDD > maxValue Then Throw New FixedLengthFieldFormatException(String.Format(CultureInfo.CurrentCulture, "Date {0} found at index {1:N0} is not in the valid range from {2} to {3}.", GetDateYYYYMMDD, fieldStart, minValue, maxValue))
    End Function

    ''' <summary>Gets a date field formatted YYYYMMDD of length 8.</summary>
    ''' <returns>Value of the date field.  If the field is not a date field or is out of range a 
    ''' FixedLengthFieldFormatException will be thrown.</returns>
    Public Function GetDateYYYYMMDD() As Date
        ' With no bounds given, any date the constructor accepts is returned.
        Return GetDateYYYYMMDD(Date.MinValue, Date.MaxValue)
    End Function

    ''' <summary>Gets a TimeSpan field formatted HHMMSS of length 6.</summary>
    ''' <param name="minValue">Minimum valid value for the TimeSpan field.</param>
    ''' <param name="maxValue">Maximum valid value for the TimeSpan field.</param>
    ''' <returns>Value of the TimeSpan field.  If the field is not a TimeSpan field or is out of range a 
    ''' FixedLengthFieldFormatException will be thrown.</returns>
    Public Function GetTimeSpanHHMMSS(ByVal minValue As TimeSpan, ByVal maxValue As TimeSpan) As TimeSpan
        ' Three GetLong calls advance the index, so the start of the 6-character field is kept
        ' here for the message.
        Dim fieldStart As Integer = myCurrentIndex
        ' Arguments are evaluated left to right, so hours, minutes and seconds are read in
        ' that order. GetLong keeps the products in Long range, since 23 hours is
        ' 828,000,000,000 ticks. Example: "013005" gives 36,000,000,000 + 18,000,000,000 +
        ' 50,000,000 = 54,050,000,000 ticks, which is 1:30:05. The largest possible value is
        ' 23:59:59.
        GetTimeSpanHHMMSS = New TimeSpan(GetLong(2, 0, 23) * TimeSpan.TicksPerHour + GetLong(2, 0, 59) * TimeSpan.TicksPerMinute + GetLong(2, 0, 59) * TimeSpan.TicksPerSecond)
        If GetTimeSpanHHMMSS < minValue OrElse GetTimeSpanHHMMSS > maxValue Then Throw New FixedLengthFieldFormatException(String.Format(CultureInfo.CurrentCulture, "Time {0} found at index {1:N0} is not in the valid range from {2} to {3}.", GetTimeSpanHHMMSS, fieldStart, minValue, maxValue))
    End Function

    ''' <summary>Gets a TimeSpan field formatted HHMMSS of length 6.</summary>
    ''' <returns>Value of the TimeSpan field.  If the field is not a TimeSpan field or is out of range a 
    ''' FixedLengthFieldFormatException will be thrown.</returns>
    Public Function GetTimeSpanHHMMSS() As TimeSpan
        ' TimeSpan.MinValue and TimeSpan.MaxValue disable the range check, so only the
        ' per-part limits apply.
        Return GetTimeSpanHHMMSS(TimeSpan.MinValue, TimeSpan.MaxValue)
    End Function

    ''' <summary>Gets a TimeSpan field formatted HHMM of length 4.</summary>
    ''' <param name="minValue">Minimum valid value for the TimeSpan field.</param>
    ''' <param name="maxValue">Maximum valid value for the TimeSpan field.</param>
    ''' <returns>Value of the TimeSpan field.  If the field is not a TimeSpan field or is out of range a 
    ''' FixedLengthFieldFormatException will be thrown.</returns>
    Public Function GetTimeSpanHHMM(ByVal minValue As TimeSpan, ByVal maxValue As TimeSpan) As TimeSpan
        ' Two GetLong calls advance the index, so the start of the 4-character field is kept
        ' here for the message.
        Dim fieldStart As Integer = myCurrentIndex
        ' Same order and tick arithmetic as GetTimeSpanHHMMSS with no seconds part. Example:
        ' "0915" gives 9 hours 15 minutes, 33,300,000,000 ticks.
        GetTimeSpanHHMM = New TimeSpan(GetLong(2, 0, 23) * TimeSpan.TicksPerHour + GetLong(2, 0, 59) * TimeSpan.TicksPerMinute)
        If GetTimeSpanHHMM < minValue OrElse GetTimeSpanHHMM > maxValue Then Throw New FixedLengthFieldFormatException(String.Format(CultureInfo.CurrentCulture, "Time {0} found at index {1:N0} is not in the valid range from {2} to {3}.", GetTimeSpanHHMM, fieldStart, minValue, maxValue))
    End Function

    ''' <summary>Gets a TimeSpan field formatted HHMM of length 4.</summary>
    ''' <returns>Value of the TimeSpan field.  If the field is not a TimeSpan field or is out of range a 
    ''' FixedLengthFieldFormatException will be thrown.</returns>
    Public Function GetTimeSpanHHMM() As TimeSpan
        Return GetTimeSpanHHMM(TimeSpan.MinValue, TimeSpan.MaxValue)
    End Function

    ''' <summary>If the current parse position is at the end of the line then returns True, otherwise False.</summary>
    Public ReadOnly Property AtEnd() As Boolean
        Get
            ' The comparison uses >= rather than =, so an empty line counts as at its end
            ' before anything is read.
            Return myCurrentIndex >= myLine.Length
        End Get
    End Property
End Class

''' <summary>Exception class for errors in format when parsing fixed length fields.</summary>
<Serializable()> _
Public Class FixedLengthFieldFormatException
    Inherits Exception

    ''' <summary>Constructor with no message and no inner exception.</summary>
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>Constructor with message, but no inner exception.</summary>
    ''' <param name="message">Message describing the exception.</param>
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
    ''' <summary>Constructor with message and inner exception.</summary>
    ''' <param name="message">Message describing the exception.</param>
    ''' <param name="inner">An inner exception.</param>
    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub
    ''' <summary>Constructor with serialized information and a specified source or destination of the serialized stream.</summary>
    ''' <param name="info">An info object containing serialized object data about the exception being thrown.</param>
    ''' <param name="context">An object describing the source or destination of the serialized stream.</param>
    ''' <exception cref="System.ArgumentNullException">The info parameter is null.</exception>
    ''' <exception cref="System.Runtime.Serialization.SerializationException">The class name is null or HResult is zero.</exception>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' A serializable exception needs this constructor so it can be rebuilt when
        ' deserialized, for example when it crosses an AppDomain boundary.
        MyBase.New(info, context)
    End Sub
End Class
