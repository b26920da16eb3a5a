' Defines a date/time column whose usage mode (date only, date with hours and minutes, or full
' time) governs everything else. Stored bounds and defaults are trimmed to that precision,
' validation and SQL CHECK constraints reject finer parts, and the display format, text-conversion
' SQL and derived part fields follow it. Usage, MinValue, MaxValue and DefaultValue all funnel
' through SetRange and TrimToUsage, so changing the mode re-trims every stored value before the
' format string is recomputed. Constructors that take a usage set it before SetRange and call
' DetermineFormatString last.
Namespace FieldTypes
Partial Public Class DateTimeField
    Inherits RangeValidatingField

#Region "Private functions dealing with Usage"

    ''' <summary>
    ''' Maps the usage to a standard .NET format specifier: d is short date, f is long date with
    ''' short time, G is short date with long time. It must run after every usage change, which the
    ''' constructors and the Usage setter do.
    ''' </summary>
    Private Sub DetermineFormatString()
        Select Case Me.myUsage
            Case DateTimeUsage.DateOnly
                Me.FormatString = "d"
            Case DateTimeUsage.DateAndHourMinute
                Me.FormatString = "f"
            Case DateTimeUsage.DateAndTime
                Me.FormatString = "G"
        End Select
    End Sub

    ''' <summary>
    ''' Drops the parts finer than the usage allows. For example, 14:37:52.5 becomes midnight of the
    ''' same day for DateOnly, becomes 14:37:00 for DateAndHourMinute, and stays as is for
    ''' DateAndTime.
    ''' </summary>
    Public Function TrimToUsage(ByVal value As Date) As Date
        Select Case Me.myUsage
            Case DateTimeUsage.DateOnly
                Return value.Date
            Case DateTimeUsage.DateAndHourMinute
                Return New Date(value.Year, value.Month, value.Day, _
                value.Hour, value.Minute, 0)
            Case DateTimeUsage.DateAndTime
                Return value
        End Select
    End Function

#End Region

#Region "Private utility functions"

    Public Sub SetRange(ByVal minValue As Date, ByVal maxValue As Date)
        ' Bounds are compared before trimming and must satisfy min < max strictly, so equal bounds
        ' throw; both are then stored trimmed to the current usage.
        If minValue >= maxValue Then
            Throw New System.ArgumentException("minValue muss kleiner als maxValue sein.")
        End If

        Me.MinObject = Me.TrimToUsage(minValue)
        Me.MaxObject = Me.TrimToUsage(maxValue)

        ' An existing default outside the new bounds is dropped rather than clamped. One inside is
        ' reassigned so that the setter trims it to the current usage.
        If Me.HasDefault Then
            If Me.DefaultValue < Me.MinValue Or Me.DefaultValue > Me.MaxValue Then
                Me.RemoveDefaultValue()
            Else
                Me.DefaultValue = Me.DefaultValue
            End If
        End If
    End Sub

    ''' <summary>
    ''' Without a default the getter returns Nothing, which for Date is its zero value, so callers
    ''' must check HasDefault instead of inspecting the result.
    ''' </summary>
    Public Property DefaultValue() As Date
    Get
        If Me.HasDefault Then
            Return Me.TrimToUsage(DirectCast(Me.UntypedDefaultValue, Date))
        Else
            Return Nothing
        End If
    End Get
    Set(ByVal value As Date)
        ' The value is trimmed on store and again on read, so a stored default always reads back
        ' at the current precision.
        Me.UntypedDefaultValue = Me.TrimToUsage(value)
    End Set
    End Property

#End Region

#Region "SQL Creation"

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
        MyBase.New(name, isNullable)
        ' The default bounds are midnight values, so trimming them under any usage leaves them
        ' unchanged.
        Me.SetRange(#01/01/1900#, #12/31/2099#)
        Me.DetermineFormatString()
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Date, ByVal maxValue As Date)
        MyBase.New(name, isNullable)
        Me.SetRange(minValue, maxValue)
        Me.DetermineFormatString()
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Date, ByVal maxValue As Date, ByVal defaultValue As Date)
        MyBase.New(name, isNullable)
        Me.SetRange(minValue, maxValue)
        ' The default is assigned after SetRange, whose pruning only touches a default that
        ' already exists, so this value is not checked against the bounds here.
        Me.DefaultValue = defaultValue
        Me.DetermineFormatString()
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal usage As DateTimeUsage)
        MyBase.New(name, isNullable)
        Me.SetRange(#01/01/1900#, #12/31/2099#)
        ' SetRange has already run under the initial DateOnly mode; with the midnight default
        ' bounds that order makes no difference.
        Me.myUsage = usage
        Me.DetermineFormatString()
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Date, ByVal maxValue As Date, ByVal usage As DateTimeUsage)
        MyBase.New(name, isNullable)
        ' The mode is set before SetRange so the given bounds are trimmed to it.
        Me.myUsage = usage
        Me.SetRange(minValue, maxValue)
        Me.DetermineFormatString()
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Date, ByVal maxValue As Date, ByVal defaultValue As Date, ByVal usage As DateTimeUsage)
        MyBase.New(name, isNullable)
        Me.myUsage = usage
        Me.SetRange(minValue, maxValue)
        Me.DefaultValue = defaultValue
        Me.DetermineFormatString()
    End Sub

    ''' <summary>
    ''' Setting either bound goes through SetRange with the other current bound, so a new minimum
    ''' not below the current maximum throws. To move both bounds, set them in an order that keeps
    ''' min &lt; max at every step.
    ''' </summary>
    Public Property MinValue() As Date
        Get
            Return CType(Me.MinObject, Date)
        End Get
        Set(ByVal value As Date)
            SetRange(value, Me.MaxValue)
        End Set
    End Property

    Public Property MaxValue() As Date
        Get
            Return CType(Me.MaxObject, Date)
        End Get
        Set(ByVal value As Date)
            SetRange(Me.MinValue, value)
        End Set
    End Property

    ''' <summary>
    ''' Ausdrucksmuster zur Definition des gewünschten Verwendungszwecks.
    ''' </summary>
    Public Property Usage() As DateTimeUsage
        Get
            Return myUsage
        End Get
        Set(ByVal value As DateTimeUsage)
            ' The self-assignments push the bounds and the default back through SetRange and
            ' TrimToUsage under the new mode. Switching from DateAndTime to DateOnly, for
            ' instance, turns a bound at 14:37 into midnight of that day.
            myUsage = value
            Me.MinValue = Me.MinValue
            Me.MaxValue = Me.MaxValue
            If Me.HasDefault Then
                Me.DefaultValue = Me.DefaultValue
            End If
            DetermineFormatString()
        End Set
    End Property

#End Region

#Region "Value validation"

    ''' <summary>
    ''' Runs the base checks first and adds its own only when they pass and the value is not DBNull.
    ''' The type must be DateTime, then the value must lie within the trimmed bounds, then it must
    ''' match the precision. For example, 10:15:30 fails for DateAndHourMinute because trimming
    ''' gives 10:15:00.
    ''' </summary>
    Public Overloads Overrides Function GetValueErrorMessage(ByVal value As Object) As String
        Dim baseMessage As String

        baseMessage = MyBase.GetValueErrorMessage(value)
        If baseMessage.Length = 0 And Not Convert.IsDBNull(value) Then
            If TypeOf value Is System.DateTime Then
                Dim d As Date = CDate(value)
                If d < Me.MinValue Or d > Me.MaxValue Then
                    Return Me.RangeErrorMessage
                End If

                If Me.myUsage = DateTimeUsage.DateOnly And d.TimeOfDay.Ticks <> 0 Then
                    Return "Das Feld " & Me.FriendlyName & " kann nur ein Datum ohne Uhrzeit enthalten."
                End If

                If Me.myUsage = DateTimeUsage.DateAndHourMinute AndAlso TrimToUsage(d) <> d Then
                    Return "Das Feld " & Me.FriendlyName & " kann nur ein Datum, Stunden und Minuten enthalten."
                End If
            Else
                Return "Das Feld " & Me.FriendlyName & " ist kein Datum."
            End If
        End If

        Return baseMessage
    End Function

#End Region

#Region "Value formatting"

    Public Overloads Overrides ReadOnly Property VbTypeName() As String
        Get
            Return "Date"
        End Get
    End Property

    ''' <summary>
    ''' Diese Funktion konvertiert den übergebenen Wert in das Format, 
    ''' das in VB-Code zur Erzeugung eines entsprechenden Literals dient.
    ''' </summary>
    Public Overrides Function FormatValueForVb(ByVal value As Object) As String
        ' Produces a VB date literal of the form #M/d/yyyy HH:mm:ss#, and Nothing or DBNull yields
        ' an empty string. The backslash escapes keep slashes and colons literal so
        ' current-culture separators never appear, and fractional seconds are not written.
        If value Is Nothing OrElse Convert.IsDBNull(value) Then
            Return String.Empty
        Else
            Return String.Format("{0:\#M\/d\/yyyy HH\:mm\:ss\#}", _
            CType(value, Date))
        End If
    End Function

    Public Overrides Function FormatValueForSqlServer(ByVal value As Object) As String
        If value Is Nothing OrElse Convert.IsDBNull(value) Then
            Return "NULL"
        Else
            ' Style 121 is the canonical yyyy-mm-dd hh:mi:ss form, which SQL Server reads the same
            ' under any language setting. The invariant culture keeps digits fixed, and the format
            ' string drops milliseconds.
            Return String.Format(System.Globalization.CultureInfo.InvariantCulture, _
            "CONVERT(DATETIME, '{0:yyyy-MM-dd HH:mm:ss}', 121)", CType(value, Date))
        End If
    End Function

#End Region

    ''' <summary>
    ''' Diese Funktion gibt den Finder-Code zur Konvertierung in Text aus.
    ''' </summary>
    Public Overrides Function GetSqlToStringExpression(ByVal tableAliasToUse As String, ByVal nestingLevel As Integer, ByVal potentialGroupByExpressions As System.Collections.Specialized.StringCollection) As String
        Dim groupByCandidate As String

        ' Adds the aliased column to the caller's GROUP BY candidates once, skipping duplicates;
        ' when the collection is Nothing, this step is skipped.
        groupByCandidate = tableAliasToUse & "." & GetAliasInFindView()
        If Not (potentialGroupByExpressions Is Nothing) AndAlso _
                Not potentialGroupByExpressions.Contains(groupByCandidate) Then
            potentialGroupByExpressions.Add(groupByCandidate)
        End If

        Dim result As New System.Text.StringBuilder
        ' Builds CONVERT(NVARCHAR(50), alias.col, 120 or 121) and wraps it in COALESCE(..., N'')
        ' when nullable. For DateOnly the text is cut to its first 10 characters, the yyyy-mm-dd
        ' part, via SUBSTRING(..., 1, 10). Style 121 with milliseconds is used only for
        ' DateAndTime.
        If Me.IsNullable Then
            result.Append("COALESCE(")
        End If
        Select Case Me.Usage
            Case DateTimeUsage.DateOnly
                result.Append("SUBSTRING(")
        End Select
        result.Append("CONVERT(NVARCHAR(50), ")
        result.Append(tableAliasToUse)
        result.Append(".")
        result.Append(GetAliasInFindView())
        If Me.Usage = DateTimeUsage.DateAndTime Then
            result.Append(", 121)")
        Else
            result.Append(", 120)")
        End If
        Select Case Me.Usage
            Case DateTimeUsage.DateOnly
                result.Append(", 1, 10)")
        End Select
        If Me.IsNullable Then
            result.Append(", N'')")
        End If
        Return result.ToString
    End Function

    Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder, ByVal serverFieldName As String)
        MyBase.AddSqlServerCheckExpression(conditionBuilder, serverFieldName)
        ' After the base constraints, adds a CHECK term. DateOnly requires zero hour, minute,
        ' second and millisecond; DateAndHourMinute requires zero second and millisecond. Nullable
        ' columns get an IS NULL alternative, and DateAndTime adds nothing here.
        Select Case Me.myUsage
            Case DateTimeUsage.DateOnly
                If Me.IsNullable Then
                    conditionBuilder.AddExpression( _
                        String.Format("{0} IS NULL OR (" & _
                        "DATEPART(HOUR, {0}) = 0 AND " & _
                        "DATEPART(MINUTE, {0}) = 0 AND " & _
                        "DATEPART(SECOND, {0}) = 0 AND " & _
                        "DATEPART(MILLISECOND, {0}) = 0)", _
                        serverFieldName))
                Else
                    conditionBuilder.AddExpression( _
                        String.Format("DATEPART(HOUR, {0}) = 0 AND " & _
                        "DATEPART(MINUTE, {0}) = 0 AND " & _
                        "DATEPART(SECOND, {0}) = 0 AND " & _
                        "DATEPART(MILLISECOND, {0}) = 0", _
                        serverFieldName))
                End If
            Case DateTimeUsage.DateAndHourMinute
                If Me.IsNullable Then
                    conditionBuilder.AddExpression( _
                        String.Format("{0} IS NULL OR (" & _
                        "DATEPART(SECOND, {0}) = 0 AND " & _
                        "DATEPART(MILLISECOND, {0}) = 0)", _
                        serverFieldName))
                Else
                    conditionBuilder.AddExpression( _
                        String.Format("DATEPART(SECOND, {0}) = 0 AND " & _
                        "DATEPART(MILLISECOND, {0}) = 0", _
                        serverFieldName))
                End If
        End Select
    End Sub

    Public Overrides ReadOnly Property DataType() As System.Type
        Get
            Return (New Date).GetType
        End Get
    End Property

    Public Overrides ReadOnly Property SqlServerTypeName() As String
        Get
            Return "DATETIME"
        End Get
    End Property

    Public Overrides Function CreateSqlServerParameter() As System.Data.SqlClient.SqlParameter
        Return New System.Data.SqlClient.SqlParameter( _
        Me.Name, Data.SqlDbType.DateTime)
    End Function

    ''' <summary>
    ''' Diese Funktion konvertiert den übergebenen Wert in das Format,
    ''' das als URL-Parameter für Microsoft SQL Server Reporting Services
    ''' verwendet werden kann.
    ''' </summary>
    Public Overrides Function FormatValueForSqlServerReportingServicesUrlParameter(ByVal value As Object) As String
        If value Is Nothing OrElse Convert.IsDBNull(value) Then
            Return String.Empty
        Else
            ' Uses the current culture's default date and time pattern, so the parameter text
            ' depends on the thread culture in effect when the URL is built.
            Return DirectCast(value, Date).ToString(Globalization.DateTimeFormatInfo.CurrentInfo)
        End If
    End Function

    Public Overrides ReadOnly Property MicrosoftOfficeFormatString() As String
        Get
            Select Case Me.Usage
                Case DateTimeUsage.DateOnly
                    Return "dd.MM.yyyy"
                Case DateTimeUsage.DateAndHourMinute
                    Return "dd.MM.yyyy hh:mm"
                Case Else
                    ' To avoid having to worry about adapting for each case,
                    ' it is easier to always provide for the maximum precision
                    Return "dd.MM.yyyy hh:mm:ss"
            End Select
        End Get
    End Property

    Protected Overrides Function DataGateGetDefaultValueRepresentationForFieldPropertyXmlCommentText(ByVal namedObjectToUse As INamedObject) As String
        If Me.HasDefault Then
            Dim differenceToToday As TimeSpan

            ' Today minus the default, so a positive span means the default lies in the past: a
            ' default three days back gives 3.00:00:00 and the before wording. Because it is
            ' measured against today, the generated text changes with the day it is produced.
            differenceToToday = Date.Today.Subtract(Me.DefaultValue)
            If differenceToToday.Ticks = 0 Then
                Return "Default value is the current date."
            ElseIf Math.Abs(differenceToToday.Days) <= 14 Then
                If differenceToToday.Ticks > 0 Then
                    Return "Default value is " & differenceToToday.ToString & " before " & _
                    "the current date."
                Else
                    ' A future default yields a negative span; taking its absolute tick count
                    ' gives the printable distance for the after wording.
                    differenceToToday = TimeSpan.FromTicks(Math.Abs(differenceToToday.Ticks))
                    Return "Default value is " & differenceToToday.ToString & " after " & _
                    "the current date."
                End If
            Else
                ' Beyond 14 days in either direction the default is shown as its formatted value
                ' instead of a relative distance.
                Return "Default value is " & Me.FormatValue(Me.UntypedDefaultValue) & "."
            End If
        Else
            Return MyBase.DataGateGetDefaultValueRepresentationForFieldPropertyXmlCommentText(namedObjectToUse)
        End If
    End Function

    Public Overrides Function DataGateGetFieldPropertyXmlCommentText(ByVal namedObjectToUse As INamedObject) As String
        Return MyBase.DataGateGetFieldPropertyXmlCommentText(namedObjectToUse) & " Usage is " & _
        Me.Usage.ToString & "."
    End Function

    Public Overrides Sub AutoCreateSupplementalFields(ByVal args As AutoCreateSupplementalFieldsArgs)
        If args Is Nothing Then Throw New ArgumentNullException("args")
        MyBase.AutoCreateSupplementalFields(args)

        ' The year field is bounded by the years of MinValue and MaxValue. Every derived field
        ' shares this field's nullability and is filled by its DATEPART template applied to this
        ' column.
        args.AddDefinition(New YearField( _
        Me.Name & "AutoYear", Me.IsNullable, Me.MinValue.Year, Me.MaxValue.Year) With {.FriendlyName = Me.FriendlyName & " - Jahr"}, _
        "DATEPART(YEAR, {0})", _
        Me.Name)

        args.AddDefinition(New MonthField( _
        Me.Name & "AutoMonth", Me.IsNullable) With {.FriendlyName = Me.FriendlyName & " - Monat"}, _
        "DATEPART(MONTH, {0})", _
        Me.Name)

        args.AddDefinition(New DayOfMonthField( _
        Me.Name & "AutoDay", Me.IsNullable) With {.FriendlyName = Me.FriendlyName & " - Tag"}, _
        "DATEPART(DAY, {0})", _
        Me.Name)

        ' The modulo turns a DATEPART result of 7 into 0, so weekday numbers range from 0 to 6.
        args.AddDefinition(New DayOfWeekField( _
        Me.Name & "AutoWeekday", Me.IsNullable) With {.FriendlyName = Me.FriendlyName & " - Wochentag"}, _
        "DATEPART(WEEKDAY, {0}) % 7", _
        Me.Name)

        ' The >= tests rank usages by their numeric enum values: hour and minute fields appear for
        ' DateAndHourMinute and above, and a seconds field only for DateAndTime and above.
        If Me.Usage >= DateTimeUsage.DateAndHourMinute Then
            args.AddDefinition(New HourField( _
            Me.Name & "AutoHour", Me.IsNullable) With {.FriendlyName = Me.FriendlyName & " - Stunde"}, _
            "DATEPART(HOUR, {0})", _
            Me.Name)

            args.AddDefinition(New MinuteOrSecondField( _
            Me.Name & "AutoMinute", Me.IsNullable) With {.FriendlyName = Me.FriendlyName & " - Minute"}, _
            "DATEPART(MINUTE, {0})", _
            Me.Name)

            If Me.Usage >= DateTimeUsage.DateAndTime Then
                args.AddDefinition(New MinuteOrSecondField( _
                Me.Name & "AutoSecond", Me.IsNullable) With {.FriendlyName = Me.FriendlyName & " - Sekunde"}, _
                "DATEPART(SECOND, {0})", _
                Me.Name)
            End If
        End If
    End Sub
End Class
End Namespace
