' Restricts a StringField to the digits 0 to 9, optionally also accepting ? and * as wildcard
' characters. The rule is enforced in two places: GetValueErrorMessage checks values in code after
' the base length and pattern checks, and AddSqlServerCheckExpression adds an equivalent SQL
' Server LIKE condition to the column check. When FillWithSingleCharWildcard is set, the field
' must be exactly MaxLength long and a DBNull value passes validation. In that case Check also
' registers a FillUpStringField rule built with ? on the parent, once.
Imports MiraRex.ApplicationCreator.FieldBasedBusinessRuleTypes
Imports System.Text

Namespace FieldTypes
    Public Class DigitStringField
        Inherits StringField

        ''' <summary>
        ''' Set once Check has registered the FillUpStringField rule, so calling Check again does
        ''' not add a second copy to the parent's rules.
        ''' </summary>
        Private myIsFieldBasedBusinessRuleAdded As Boolean

        Public Sub New(ByVal name As String, ByVal isNullable As Boolean, _
              ByVal minLength As Integer, ByVal maxLength As Integer)
            MyBase.New(name, isNullable, minLength, maxLength)
        End Sub

        ''' <summary>
        ''' The minimum length is 1, or equal to maxLength when filling with ? is requested, so with
        ''' maxLength 8 every value must then be exactly 8 characters. Filling cannot be combined
        ''' with the * wildcard.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal isNullable As Boolean, _
              ByVal maxLength As Integer, ByVal allowSingleCharWildcard As Boolean, _
              ByVal allowMultipleCharWildcard As Boolean, ByVal fillWithSingleCharWildcard As Boolean)
            MyBase.New(name, isNullable, 1, maxLength)

            If fillWithSingleCharWildcard Then
                MinLength = maxLength
            End If

            If allowMultipleCharWildcard And fillWithSingleCharWildcard Then _
                Throw New ArgumentException("allowMultipleCharWildcard und fillWithSingleCharWildcard dürfen nicht beide True sein.")

            _AllowSingleCharWildcard = allowSingleCharWildcard
            _AllowMultipleCharWildcard = allowMultipleCharWildcard
            _FillWithSingleCharWildcard = fillWithSingleCharWildcard
        End Sub

        Public ReadOnly Property AllowSingleCharWildcard As Boolean

        Public ReadOnly Property AllowMultipleCharWildcard As Boolean

        Public ReadOnly Property FillWithSingleCharWildcard As Boolean

        Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
            ' With filling enabled, a DBNull value is accepted before any base check runs, even
            ' when the field is not nullable.
            If Convert.IsDBNull(value) And FillWithSingleCharWildcard Then
                Return String.Empty
            End If
            Dim check As String = MyBase.GetValueErrorMessage(value)
            ' Only runs when the base checks passed, which means the value is a String here; the
            ' first disallowed character ends the scan with a single message.
            If check.Length = 0 And Not Convert.IsDBNull(value) Then
                Dim stringValue As String = CStr(value)
                For i As Integer = 0 To stringValue.Length - 1
                    If Not ((stringValue.Chars(i) >= "0"c And stringValue.Chars(i) <= "9"c) Or (AllowSingleCharWildcard And stringValue.Chars(i) = "?"c) _
                            Or (AllowMultipleCharWildcard And stringValue.Chars(i) = "*"c)) Then
                        Dim msg As New StringBuilder
                        msg.Append("Das Feld ")
                        msg.Append(FriendlyName)
                        msg.Append(" darf nur aus den Zeichen 0 - 9")
                        ' Lists the allowed characters: both wildcards give "0 - 9, ? und *", only
                        ' ? gives "0 - 9 und ?", and only * gives "0 - 9 und *".
                        If AllowSingleCharWildcard Then
                            If AllowMultipleCharWildcard Then
                                msg.Append(", ")
                            Else
                                msg.Append(" und ")
                            End If
                            msg.Append("?"c)
                        End If
                        If AllowMultipleCharWildcard Then
                            msg.Append(" und ")
                            msg.Append("*"c)
                        End If
                        msg.Append(" bestehen.")
                        Return msg.ToString()
                    End If
                Next
            End If
            Return check
        End Function

        Public Overrides Sub Check()
            MyBase.Check()

            If FillWithSingleCharWildcard AndAlso Not myIsFieldBasedBusinessRuleAdded Then
                myIsFieldBasedBusinessRuleAdded = True
                Parent.FieldBasedBusinessRules.Add(New FillUpStringField(Me, "?"c))
            End If
        End Sub

        Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder, ByVal serverFieldName As String)
            MyBase.AddSqlServerCheckExpression(conditionBuilder, serverFieldName)

            ' Builds one bracket class for a single position, e.g. [0123456789?] when only ? is
            ' allowed; inside SQL Server brackets, ? and * are matched as plain characters.
            Dim allowedCharacters As New StringBuilder
            allowedCharacters.Append("[0123456789")
            If AllowSingleCharWildcard Then _
                allowedCharacters.Append("?"c)
            If AllowMultipleCharWildcard Then _
                allowedCharacters.Append("*"c)
            allowedCharacters.Append("]"c)
            Dim singleChars As String = allowedCharacters.ToString()

            allowedCharacters = New StringBuilder
            Dim patternConditions As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
            If IsNullable Then _
                patternConditions.AddExpression(String.Format("{0} IS NULL", serverFieldName))
            ' Adds one LIKE alternative per allowed length, so MinLength 2 and MaxLength 3 give a
            ' two-class and a three-class pattern, plus IS NULL when nullable. The whole OR group
            ' is added to the caller's builder as a single expression.
            For i As Integer = 1 To MaxLength
                allowedCharacters.Append(singleChars)
                If i >= MinLength Then
                    patternConditions.AddExpression(String.Format("{0} LIKE N'{1}'", serverFieldName, allowedCharacters.ToString()))
                End If
            Next
            conditionBuilder.AddExpression(patternConditions.ToString())
        End Sub
    End Class
End Namespace
