' Defines a text field that accepts only the digits 0–9, optionally with "?" and "*" as extra
' characters. The rule is enforced twice: once in application-side validation and once in a
' generated SQL Server check expression. The constructor fixes the wildcard flags once. Validation
' runs the StringField length and pattern checks first, then scans the characters. The SQL
' expression adds one LIKE alternative per allowed length. In fill mode the value must use the
' full maximum length, and Check registers a FillUpStringField business rule with "?" on the
' parent.
Imports MiraRex.Utilities.Collections
Imports MiraRex.ApplicationCreator.SqlServer

Imports System.Text

Namespace FieldTypes

  Public Class DigitStringField
    Inherits StringField


#Region "Constructors"

    ''' <summary>
    ''' Plain digit field: all three wildcard flags keep their default False, so only 0–9 pass
    ''' validation and the SQL check.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minLength As Integer, ByVal maxLength As Integer)

      MyBase.New(name, isNullable, minLength, maxLength)
    End Sub

    ''' <summary>
    ''' The minimum length starts at 1. With fillWithSingleCharWildcard it is raised to maxLength,
    ''' so values must be exactly maxLength characters long; for example, maxLength 6 with fill
    ''' gives the range 6–6.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal maxLength As Integer, ByVal allowSingleCharWildcard As Boolean, ByVal allowMultipleCharWildcard As Boolean, ByVal fillWithSingleCharWildcard As Boolean)

      MyBase.New(name, isNullable, 1, maxLength)

      If (fillWithSingleCharWildcard) Then Me.MinLength = maxLength

      ' Both operands are evaluated because And does not short-circuit. The exception is raised
      ' after MinLength has already been changed, and construction then fails.
      If ((allowMultipleCharWildcard) And (fillWithSingleCharWildcard)) Then Throw (New ArgumentException("allowMultipleCharWildcard und fillWithSingleCharWildcard dürfen nicht beide True sein."))

      _AllowSingleCharWildcard = allowSingleCharWildcard
      _AllowMultipleCharWildcard = allowMultipleCharWildcard
      _FillWithSingleCharWildcard = fillWithSingleCharWildcard
    End Sub

#End Region

#Region "AllowSingleCharWildcard, AllowMultipleCharWildcard, FillWithSingleCharWildcard"

    Private _AllowSingleCharWildcard As Boolean


    Public ReadOnly Property AllowSingleCharWildcard() As Boolean

      Get
        Return (_AllowSingleCharWildcard)
      End Get
    End Property


    Private _AllowMultipleCharWildcard As Boolean


    Public ReadOnly Property AllowMultipleCharWildcard() As Boolean

      Get
        Return (_AllowMultipleCharWildcard)
      End Get
    End Property


    Private _FillWithSingleCharWildcard As Boolean


    Public ReadOnly Property FillWithSingleCharWildcard() As Boolean

      Get
        Return (_FillWithSingleCharWildcard)
      End Get
    End Property

#End Region

#Region "GetValueErrorMessage"

    Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String

      ' In fill mode DBNull is accepted at once, without consulting the StringField checks.
      If ((Convert.IsDBNull(value)) And (Me.FillWithSingleCharWildcard)) Then
        Return (String.Empty)
      Else
        Dim errorMessage As String

        errorMessage = MyBase.GetValueErrorMessage(value)

        ' Only a value that passed the length and pattern checks and is not DBNull is scanned. The
        ' first offending character ends the scan with a message.
        If ((errorMessage.Length = 0) And (Not (Convert.IsDBNull(value)))) Then
          Dim stringValue As String = DirectCast(value, String)

          For index As Integer = 0 To stringValue.Length - 1
            ' Only 0 - 9, as in the SQL check below.
            If (Not (((stringValue.Chars(index) >= "0"c) And (stringValue.Chars(index) <= "9"c)) Or ((Me.AllowSingleCharWildcard) And (stringValue.Chars(index) = "?"c)) Or ((Me.AllowMultipleCharWildcard) And (stringValue.Chars(index) = "*"c)))) Then
              Dim result As StringBuilder


              result = New StringBuilder

              ' The German message lists the allowed characters: with both wildcards "0 - 9, ? und
              ' *", with only "?" "0 - 9 und ?", and with only "*" "0 - 9 und *".
              result.Append("Das Feld ")
              result.Append(Me.FriendlyName)
              result.Append(" darf nur aus den Zeichen 0 - 9")

              If (Me.AllowSingleCharWildcard) Then
                If (Me.AllowMultipleCharWildcard) Then
                  result.Append(", ")
                Else
                  result.Append(" und ")
                End If

                result.Append("?"c)
              End If

              If (Me.AllowMultipleCharWildcard) Then
                result.Append(" und ")
                result.Append("*"c)
              End If

              result.Append(" bestehen.")

              Return (result.ToString())
            End If
          Next
        End If

        Return (errorMessage)
      End If
    End Function

#End Region


    Public Overrides Sub Check()

      MyBase.Check()

      If (Me.FillWithSingleCharWildcard) Then
        ' The flag makes sure that repeated Check calls register the FillUpStringField rule with
        ' "?" on the parent only once.
        If (Not (myIsFieldBasedBusinessRuleAdded)) Then
          myIsFieldBasedBusinessRuleAdded = True

          Me.Parent.FieldBasedBusinessRules.Add(New FieldBasedBusinessRuleTypes.FillUpStringField(Me, "?"c))
        End If
      End If
    End Sub

    ''' <summary>
    ''' Set by Check once the business rule has been added, and never reset.
    ''' </summary>
    Private myIsFieldBasedBusinessRuleAdded As Boolean


#Region "AddSqlServerCheckExpression"

    Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder, ByVal serverFieldName As String)

      ' The base adds the StringField DATALENGTH minimum check before the digit patterns.
      MyBase.AddSqlServerCheckExpression(conditionBuilder, serverFieldName)

      Dim builder As StringBuilder


      ' Builds one single-character LIKE class, for example "[0123456789?*]" when both wildcards
      ' are allowed. Inside brackets, "?" and "*" are literal characters for SQL Server LIKE.
      builder = New StringBuilder("[0123456789")

      If (Me.AllowSingleCharWildcard) Then builder.Append("?"c)
      If (Me.AllowMultipleCharWildcard) Then builder.Append("*"c)

      builder.Append("]"c)


      Dim charList As String = builder.ToString()


      builder = New StringBuilder


      ' The alternatives are joined with OR, so a value passes if it is NULL (when nullable) or
      ' matches one of the fixed-length patterns.
      Dim conditions As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)

      If (Me.IsNullable) Then conditions.AddExpression(String.Format("{0} IS NULL", serverFieldName))


      ' Each iteration appends one more class, so the pattern matches exactly index characters,
      ' and only lengths from MinLength on are added. Example: MinLength 2, MaxLength 3 and no
      ' wildcards give "Col LIKE N'[0123456789][0123456789]'" OR the same pattern with three
      ' classes.
      For index As Integer = 1 To Me.MaxLength
        builder.Append(charList)

        If (index >= Me.MinLength) Then conditions.AddExpression(String.Format("{0} LIKE N'{1}'", serverFieldName, builder.ToString()))
      Next


      ' The whole OR group is handed to the caller's builder as a single expression.
      conditionBuilder.AddExpression(conditions.ToString())
    End Sub

#End Region

  End Class

End Namespace
