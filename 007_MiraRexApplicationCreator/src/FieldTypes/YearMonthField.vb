Imports System.Globalization
Imports MiraRex.Utilities

Namespace FieldTypes

  ''' <summary>
  '''   This represents a <see cref="Field">field</see> holding a year-month
  '''   value.
  ''' </summary>
  ''' <remarks>
  '''   <para>
  '''     If <see cref="AllowNullMonth" /> has been set to <see
  '''     langword="True" />, a month value of 0 signifies the entire year, as
  '''     opposed to a specific month.
  '''   </para>
  '''   <para>
  '''     The year-month value is stored as a 32-bit integer, internally
  '''     equivalent to year * 100 + month.
  '''   </para>
  ''' </remarks>
  '''
  Public Class YearMonthField

    Inherits IntegerField


    ''' <summary>
    ''' The lowest storable value for minYear. For example, 2020 gives 202000 when month 0 is
    ''' allowed and 202001 otherwise.
    ''' </summary>
    Private Shared Function StartYear(ByVal year As Integer, ByVal allowNullMonth As Boolean) As Integer

      If allowNullMonth Then
        Return year * 100
      Else
        Return year * 100 + 1  ' Month 0 not allowed.
      End If

    End Function


    ''' <exclude />
    '''
    Public Sub New(
          ByVal name As String, ByVal isNullable As Boolean, ByVal minYear As Integer,
          ByVal maxYear As Integer, ByVal allowNullMonth As Boolean)

      ' The upper bound is maxYear * 100 + 12, for example 2030 gives 203012. The range alone
      ' still admits values such as 202013, so months are checked separately.
      MyBase.New(
          name, isNullable,
          StartYear(minYear, allowNullMonth), maxYear * 100 + 12)

      ' The escaped period is a literal, not a decimal separator, so 202003 shows as 2020.03.
      FormatString = "0000\.00"
      myAllowNullMonth = allowNullMonth

    End Sub


    ''' <exclude />
    '''
    Public Overrides Sub AddSqlServerCheckExpression(
        ByVal conditionBuilder As ConditionBuilder, ByVal serverFieldName As String)

      ' The base adds the overall range. This adds the month part of the value.
      MyBase.AddSqlServerCheckExpression(conditionBuilder, serverFieldName)

      Dim monthCondition As String

      If myAllowNullMonth Then
        monthCondition = "0"
      Else
        monthCondition = "1"
      End If

      If IsNullable Then
        conditionBuilder.AddExpression(String.Format(
            CultureInfo.InvariantCulture,
            "{0} IS NULL OR {0} % 100 BETWEEN {1} AND 12",
            serverFieldName, monthCondition))

      Else
        ' For example, 202013 % 100 = 13 fails this check, and with null months disallowed so does
        ' 202000.
        conditionBuilder.AddExpression(String.Format(
            CultureInfo.InvariantCulture,
            "{0} % 100 BETWEEN {1} AND 12",
            serverFieldName, monthCondition))

      End If
    End Sub


    ''' <exclude />
    '''
    Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String

      Dim message As String

      message = MyBase.GetValueErrorMessage(value)

      If message.Length = 0 Then
        ' DBNull has already passed the base nullability check and has no month to test.
        If Not TypeOf value Is DBNull Then
          Dim monthOnly As Integer

          ' For example, 202013 Mod 100 = 13 is rejected, and 202000 gives 0, which is accepted
          ' only when null months are allowed.
          monthOnly = CInt(value) Mod 100
          If myAllowNullMonth Then
            If (monthOnly < 0) OrElse (monthOnly > 12) Then
              message = "Als Monat müssen Sie entweder 00 für das Jahr ohne einen Monat, oder eine Zahl zwischen 01 und 12 eingeben."
            End If
          Else
            If (monthOnly < 1) OrElse (monthOnly > 12) Then
              message = "Als Monat müssen Sie eine Zahl zwischen 01 und 12 eingeben."
            End If
          End If
        End If
      End If

      Return message

    End Function


    ''' <summary>
    '''   Gets a string containing the field's format for Microsoft Office
    '''   applications.
    ''' </summary>
    ''' <value>
    '''   <para>
    '''     0000"."00
    '''   </para>
    ''' </value>
    ''' <remarks>
    '''   <note type="inheritinfo">
    '''     Derived classes should override this property to return a string
    '''     containing the field's format for Microsoft Office applications, if
    '''     needed.
    '''   </note>
    ''' </remarks>
    '''
    Public Overrides ReadOnly Property MicrosoftOfficeFormatString As String
      Get
        ' Quoting the period keeps Office from reading it as a decimal separator.
        Return "0000"".""00"
      End Get
    End Property


    ''' <exclude />
    '''
    Public Overrides Function DataGateGetFieldPropertyXmlCommentText(namedObjectToUse As INamedObject) As String
      If myAllowNullMonth Then
        Return MyBase.DataGateGetFieldPropertyXmlCommentText(namedObjectToUse) &
            " 00 for month (meaning the entire year) is allowed."
      Else
        Return MyBase.DataGateGetFieldPropertyXmlCommentText(namedObjectToUse) &
            " 00 for month (meaning the entire year) is not allowed."
      End If
    End Function


    ''' <exclude />
    '''
    Public Overrides ReadOnly Property SupportsMinMaxComputations As Boolean
      Get
        ' year * 100 + month sorts in calendar order, so minimum and maximum stay meaningful.
        Return MyBase.SupportsMinMaxComputations
      End Get

    End Property


    ''' <exclude />
    '''
    Public Overrides ReadOnly Property SupportsStatisticalComputations As Boolean
      Get
        ' Sums and averages of encoded values are not year-months. For example, the average of
        ' 202012 and 202101 is 202056.5.
        Return False
      End Get
    End Property


    ''' <exclude />
    '''
    Public Overrides Sub AutoCreateSupplementalFields(args As AutoCreateSupplementalFieldsArgs)

      If args Is Nothing Then
        Throw New ArgumentNullException("args")
      End If

      ' The supplemental fields derive from the encoding: year = value / 100 (202003 gives 2020);
      ' month 0 becomes NULL, so the month field is nullable whenever null months are allowed; and
      ' the formatted text is "2020.03" or just "2020", hence lengths 4 to 7.
      MyBase.AutoCreateSupplementalFields(args)

      ' Create a numeric field containing just the year.

      args.AddDefinition(
          New FieldTypes.YearField(
          String.Concat(Name, "AutoYear"), IsNullable, Me.MinValue \ 100,
          Me.MaxValue \ 100) With {
          .FriendlyName = String.Concat(FriendlyName, " - Jahr")
          },
          "{0} / 100",
          Name)

      ' Create a numeric field containing just the month.

      args.AddDefinition(
          New FieldTypes.MonthField(
          String.Concat(Name, "AutoMonth"), IsNullable Or myAllowNullMonth) With {
          .FriendlyName = String.Concat(FriendlyName, " - Monat")
          },
          "CASE WHEN {0} % 100 = 0 THEN NULL ELSE {0} % 100 END",
          Name)

      ' Create a string field containing the client text value.

      args.AddDefinition(
          New FieldTypes.StringField(String.Concat(Name, "AutoFormatted"), IsNullable, 4, 7) With {
          .FriendlyName = String.Concat(FriendlyName, " (formatiert)")
          },
          "CASE WHEN {0} IS NULL THEN NULL ELSE CONVERT(NVARCHAR(4), {0} / 100) + CASE WHEN {0} % 100 = 0 THEN N'' ELSE N'.' + RIGHT(CONVERT(NVARCHAR(6), {0}), 2) END END",
          Name)

    End Sub


    ''' <summary>
    ''' Set only in the constructor. It controls both the client check and the SQL check.
    ''' </summary>
    Private myAllowNullMonth As Boolean

  End Class

End Namespace
