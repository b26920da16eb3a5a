Namespace RowValidatorTypes
    ''' <summary>
    ''' A <see cref="RowValidatorBase" /> which warns when the value of a <see cref="NumericField" />
    ''' does not compare to a constant in the specified way.
    ''' </summary>
    Public Class NumericFieldShouldCompareToConstant
        Inherits RowValidatorBase

#Region "Construction Methods"

        ''' <summary>
        ''' Creates a new instance which also checks unchanged rows.
        ''' </summary>
        Public Sub New(ByVal field As NumericField, ByVal comparison As ComparisonType, ByVal constant As Decimal)
            ' Always Warn, so HasSqlServerCheckExpression is always False for this type.
            MyBase.New(RowValidatorAction.Warn)
            Me.CheckParameters(field, comparison, constant)
            Me._Field = field
            Me._Comparison = comparison
            Me._Constant = constant
            Me._CheckUnchangedRows = True
        End Sub

        ''' <summary>
        ''' Creates a new instance.
        ''' </summary>
        Public Sub New(ByVal field As NumericField, ByVal comparison As ComparisonType, ByVal constant As Decimal, ByVal checkUnchangedRows As Boolean)
            MyBase.New(RowValidatorAction.Warn)
            Me.CheckParameters(field, comparison, constant)
            Me._Field = field
            Me._Comparison = comparison
            Me._Constant = constant
            Me._CheckUnchangedRows = checkUnchangedRows
        End Sub

        ''' <summary>
        ''' Validates the constructor parameters.
        ''' </summary>
        Private Sub CheckParameters(ByVal field As NumericField, ByVal comparison As ComparisonType, ByVal constant As Decimal)
            If field Is Nothing Then
                Throw New ArgumentNullException("field")
            End If

            ' StringLike has no meaning for numeric values.
            If comparison = ComparisonType.StringLike Then
                Throw New ArgumentException("ComparisonType StringLike ist für numerische Felder nicht gültig.")
            End If

            ' The constant must lie within the field's own minimum and maximum, both ends
            ' inclusive.
            If constant.CompareTo(field.UntypedMinValue) < 0 OrElse constant.CompareTo(field.UntypedMaxValue) > 0 Then
                Throw New ArgumentOutOfRangeException("constant", String.Format("Die Vergleichskonstante {0} liegt außerhalb des gültigen Wertebereichs des Feldes {1}.", constant, field.Name))
            End If
        End Sub

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' Gets the checked <see cref="Field" />.
        ''' </summary>
        Public ReadOnly Property Field As Field

        ''' <summary>
        ''' Gets how the field value should compare to the <see cref="Constant" />.
        ''' </summary>
        Public ReadOnly Property Comparison As ComparisonType

        ''' <summary>
        ''' Gets the constant the field value is compared to.
        ''' </summary>
        Public ReadOnly Property Constant As Decimal

        ''' <summary>
        ''' Gets whether rows that have not been changed are checked also.
        ''' </summary>
        Public ReadOnly Property CheckUnchangedRows As Boolean

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' See <see cref="RowValidatorBase.CheckRow" />.
        ''' </summary>
        Public Overrides Sub CheckRow(ByVal args As CheckRowArgs)
            ' With CheckUnchangedRows False, only rows whose state is not Unchanged are checked.
            If Me.CheckUnchangedRows OrElse args.Row.RowState <> DataRowState.Unchanged Then
                Dim result As Integer
                Dim comparisonText As String = Nothing
                ' The sign is taken from the constant's side: a positive result means the field
                ' value is below the constant. Example: with constant 10 and value 7 the result is
                ' positive, so GreaterOrEqual warns.
                result = Me.Constant.CompareTo(Me.FieldValue(args, Me.Field))

                ' Each case sets a text only on a violation. With no text the row passes and args
                ' is left untouched.
                Select Case Me.Comparison
                    Case ComparisonType.Equals
                        If result <> 0 Then
                            comparisonText = "gleich"
                        End If

                    Case ComparisonType.GreaterOrEqual
                        If result > 0 Then
                            comparisonText = "größer als oder gleich"
                        End If

                    Case ComparisonType.GreaterThan
                        If Not (result < 0) Then
                            comparisonText = "größer als"
                        End If

                    Case ComparisonType.SmallerOrEqual
                        If result < 0 Then
                            comparisonText = "kleiner als oder gleich"
                        End If

                    Case ComparisonType.SmallerThan
                        If Not (result > 0) Then
                            comparisonText = "kleiner als"
                        End If

                    Case ComparisonType.Unequals
                        If result = 0 Then
                            comparisonText = "ungleich"
                        End If
                End Select

                If comparisonText IsNot Nothing Then
                    ' The constant is formatted by the field in the row cache's transaction, so
                    ' the message shows it the way the field displays values.
                    args.ErrorMessage = String.Format("Der Wert des Feldes {0} sollte {1} {2} sein.", Me.Field.FriendlyName, comparisonText, Me.Field.FormatValue(args.Transaction, Me.Constant))
                    args.FocusField = Me.Field
                End If
            End If
        End Sub

#End Region

    End Class
End Namespace
