' Integer field that stores a year and month as year * 100 + month and shows it as "yyyy.mm". The
' range comes from the minimum and maximum year. The month part is checked both in code and by an
' SQL Server check expression. allowNullMonth permits month 00, meaning the whole year. The field
' also registers computed supplemental fields for the year, the month and the formatted text.
Imports System
Imports System.Globalization

Namespace FieldTypes

  Public Class YearMonthField
    Inherits IntegerField

    Private Shared Function StartYear(ByVal year As Integer,
                                      ByVal allowNullMonth As Boolean) As Integer
      ' For minYear 2000 this returns 200000 when null months are allowed and 200001 otherwise.
      ' The maximum is always maxYear * 100 + 12, for example 203012.
      If allowNullMonth Then
        Return year * 100
      Else
        Return year * 100 + 1
      End If
    End Function

    Public Sub New(ByVal name As String,
                       ByVal isNullable As Boolean,
                       ByVal minYear As Integer,
                       ByVal maxYear As Integer,
                       ByVal allowNullMonth As Boolean)
      MyBase.New(name, isNullable, YearMonthField.StartYear(minYear, allowNullMonth), maxYear * 100 + 12)

      ' The escaped dot is a literal, so 202405 is shown as "2024.05".
      Me.FormatString = "0000\.00"
      myAllowNullMonth = allowNullMonth
    End Sub


    Private ReadOnly myAllowNullMonth As Boolean

    Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder,
                                                     ByVal serverFieldName As String)
      ' The base range alone would accept values such as 202013, so a modulo condition on the
      ' month part is added.
      MyBase.AddSqlServerCheckExpression(conditionBuilder, serverFieldName)

      Dim lowMonth As String
      If myAllowNullMonth Then
        lowMonth = "0"
      Else
        lowMonth = "1"
      End If

      If Me.IsNullable Then
        ' For a column Period that allows null months this gives "Period IS NULL OR Period % 100
        ' BETWEEN 0 AND 12".
        conditionBuilder.AddExpression(String.Format(CultureInfo.InvariantCulture,
                                                     "{0} IS NULL OR {0} % 100 BETWEEN {1} AND 12",
                                                     serverFieldName,
                                                     lowMonth))
      Else
        conditionBuilder.AddExpression(String.Format(CultureInfo.InvariantCulture,
                                                     "{0} % 100 BETWEEN {1} AND 12",
                                                     serverFieldName,
                                                     lowMonth))
      End If
    End Sub

    Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
      Dim result As String = MyBase.GetValueErrorMessage(value)
      If result.Length = 0 AndAlso Not IsDBNull(value) Then
        ' The month is the last two digits of the number, so 202413 gives 13 and is rejected.
        Dim month As Integer = CInt(value) Mod 100

        If myAllowNullMonth Then
          If month < 0 OrElse month > 12 Then
            Return "Als Monat müssen Sie entweder 00 für das Jahr ohne einen Monat, oder eine Zahl zwischen 01 und 12 eingeben."
          End If

        Else
          If month < 1 OrElse month > 12 Then
            Return "Als Monat müssen Sie eine Zahl zwischen 01 und 12 eingeben."
          End If

        End If
      End If
      Return result
    End Function

    Public Overrides ReadOnly Property MicrosoftOfficeFormatString As String
      Get
        ' The Office format quotes the dot so that it is printed as a literal.
        Return "0000"".""00"
      End Get
    End Property

    Public Overrides Function DataGateGetFieldPropertyXmlCommentText(ByVal namedObjectToUse As INamedObject) As String
      If myAllowNullMonth Then
        Return MyBase.DataGateGetFieldPropertyXmlCommentText(namedObjectToUse) &
               " 00 for month (meaning the entire year) is allowed."
      Else
        Return MyBase.DataGateGetFieldPropertyXmlCommentText(namedObjectToUse) &
               " 00 for month (meaning the entire year) is not allowed."
      End If
    End Function

    Public Overrides ReadOnly Property SupportsMinMaxComputations As Boolean
      Get
        ' Min and max stay meaningful, because the order of the encoded numbers matches the order
        ' of the dates.
        Return MyBase.SupportsMinMaxComputations
      End Get
    End Property

    Public Overrides ReadOnly Property SupportsStatisticalComputations As Boolean
      Get
        ' Statistics are disabled, because sums or averages of the encoded numbers are not
        ' year-month values.
        Return False
      End Get
    End Property

    Public Overrides Sub AutoCreateSupplementalFields(ByVal args As AutoCreateSupplementalFieldsArgs)
      If args Is Nothing Then
        Throw New ArgumentNullException("args")
      Else
        MyBase.AutoCreateSupplementalFields(args)

        ' The year is computed by integer division in SQL. Its bounds come from the same division,
        ' so 200001 to 203012 gives 2000 to 2030.
        args.AddDefinition(
          New YearField(Me.Name & "AutoYear", Me.IsNullable, Me.MinValue \ 100, Me.MaxValue \ 100) With {.FriendlyName = Me.FriendlyName & " - Jahr"},
          "{0} / 100",
          Me.Name)

        ' Month 00 is mapped to NULL, so the month field is nullable whenever the field itself is
        ' nullable or null months are allowed.
        args.AddDefinition(
          New MonthField(Me.Name & "AutoMonth", Me.IsNullable Or myAllowNullMonth) With {.FriendlyName = Me.FriendlyName & " - Monat"},
          "CASE WHEN {0} % 100 = 0 THEN NULL ELSE {0} % 100 END",
          Me.Name)

        ' 202405 gives "2024.05" and 202400 gives "2024", which matches the length limits of 4 to
        ' 7.
        args.AddDefinition(
          New StringField(Me.Name & "AutoFormatted", Me.IsNullable, 4, 7) With {.FriendlyName = Me.FriendlyName & " (formatiert)"},
          "CASE WHEN {0} IS NULL THEN NULL ELSE CONVERT(NVARCHAR(4), {0} / 100) + CASE WHEN {0} % 100 = 0 THEN N'' ELSE N'.' + RIGHT(CONVERT(NVARCHAR(6), {0}), 2) END END",
          Me.Name)
      End If
    End Sub

  End Class

End Namespace
