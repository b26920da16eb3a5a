' Compares two field values of one row against a fixed relation, both in memory through
' CheckValues and as a SQL Server check condition through AddSqlServerCheckExpression. Subclasses
' choose the relation in their constructor and call CheckValues from CheckRow with their own
' message formats. A row where either value is null passes in both places. CheckValues skips the
' comparison, and the SQL condition adds an IS NULL alternative for each nullable field.
Namespace RowValidatorTypes
    Public MustInherit Class ComparingRowValidatorBase
        Inherits TwoFieldsRowValidatorBase

        Public Enum ComparisonType
            Smaller
            SmallerOrEqual
            Greater
            GreaterOrEqual
            Unequal
        End Enum

        ''' <summary>
        ''' Set once by the constructor. Both the in-memory test and the SQL operator are chosen
        ''' from it.
        ''' </summary>
        Private myComparison As ComparisonType

        Protected Sub New( _
            ByVal action As RowValidatorAction, _
            ByVal firstField As Field, _
            ByVal secondField As Field, _
            ByVal comparison As ComparisonType)

            MyBase.New(action, firstField, secondField)
            myComparison = comparison
        End Sub

        Public ReadOnly Property Comparison() As ComparisonType
            Get
                Return myComparison
            End Get
        End Property

        Protected Sub CheckValues( _
            ByVal args As CheckRowArgs, _
            ByVal formatStringAbort As String, _
            ByVal formatStringWarn As String)
            Dim firstValue As Object = Me.FirstFieldValue(args)
            Dim secondValue As Object = Me.SecondFieldValue(args)

            ' A null on either side leaves nothing to compare, so the row passes. This matches the
            ' IS NULL alternatives in the generated condition.
            If Not (Convert.IsDBNull(firstValue) _
                    Or Convert.IsDBNull(secondValue)) Then
                ' The first value must implement IComparable and accept the second value's type.
                ' CompareTo gives a negative number, zero or a positive number.
                Dim compResult As Integer = CType(firstValue, IComparable).CompareTo(secondValue)
                Dim hasError As Boolean
                ' hasError holds the negation of the wanted relation. For Smaller with 5 and 5,
                ' CompareTo gives 0, and 0 > -1 is true, so the row fails. With 4 and 5 it gives a
                ' negative number and the row passes.
                Select Case myComparison
                    Case ComparisonType.Smaller
                        hasError = compResult > -1
                    Case ComparisonType.SmallerOrEqual
                        hasError = compResult > 0
                    Case ComparisonType.Greater
                        hasError = compResult < 1
                    Case ComparisonType.GreaterOrEqual
                        hasError = compResult < 0
                    Case ComparisonType.Unequal
                        hasError = compResult = 0
                End Select

                If hasError Then
                    ' GetErrorMessage fills {0} and {1} of the chosen format with the first and
                    ' second field's friendly names.
                    Select Case Action
                        Case RowValidatorAction.Abort
                            args.ErrorMessage = GetErrorMessage( _
                                formatStringAbort)
                        Case RowValidatorAction.Warn
                            args.ErrorMessage = GetErrorMessage( _
                                formatStringWarn)
                    End Select
                    args.FocusField = FirstField
                End If
            End If
        End Sub

        Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder)
            MyBase.AddSqlServerCheckExpression(conditionBuilder)

            Dim operatorString As String
            Select Case myComparison
                Case ComparisonType.Smaller
                    operatorString = "<"
                Case ComparisonType.SmallerOrEqual
                    operatorString = "<="
                Case ComparisonType.Greater
                    operatorString = ">"
                Case ComparisonType.GreaterOrEqual
                    operatorString = ">="
                Case ComparisonType.Unequal
                    operatorString = "<>"
                Case Else
                    Throw New InvalidOperationException("Unexpected operator.")
            End Select

            ' Builds an OR of the null alternatives and the comparison, then adds it as one
            ' expression to the caller's builder. For Smaller with only From nullable, the result
            ' is roughly From IS NULL OR From < To.
            Dim nullChecks As ConditionBuilder = New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
            If FirstField.IsNullable Then
                nullChecks.AddExpression(FirstField.Name & " IS NULL")
            End If
            If SecondField.IsNullable Then
                nullChecks.AddExpression(SecondField.Name & " IS NULL")
            End If
            nullChecks.AddExpression( _
                String.Format(Globalization.CultureInfo.InvariantCulture, "{0} {1} {2}", FirstField.Name, operatorString, SecondField.Name))
            conditionBuilder.AddExpression(nullChecks.ToString)
        End Sub
    End Class
End Namespace
