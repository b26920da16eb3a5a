Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowValidatorTypes

	''' <summary>
	''' While TriggeringBooleanField equals TriggeringValue, FieldToCheck must be filled
	''' (NullIsError) or left empty. With the other boolean value, anything is accepted.
	''' </summary>
	Public Class FieldNotNullDependingOnBooleanFieldRowValidator
		Inherits RowValidatorBase

		Public ReadOnly Property TriggeringBooleanField() As BooleanField
			Get
				Return Me._TriggeringBooleanField
			End Get
		End Property
		Private ReadOnly _TriggeringBooleanField As BooleanField

		Public ReadOnly Property TriggeringValue() As Boolean
			Get
				Return Me._TriggeringValue
			End Get
		End Property
		Private ReadOnly _TriggeringValue As Boolean

		Public ReadOnly Property FieldToCheck() As Field
			Get
				Return Me._FieldToCheck
			End Get
		End Property
		Private ReadOnly _FieldToCheck As Field

		Public ReadOnly Property NullIsError() As Boolean
			Get
				Return Me._NullIsError
			End Get
		End Property
		Private ReadOnly _NullIsError As Boolean

		Public Sub New(ByVal triggeringBooleanField As BooleanField, ByVal triggeringValue As Boolean, ByVal fieldToCheck As Field, ByVal nullIsError As Boolean, ByVal action As RowValidatorAction)
			MyBase.New(action)
			' Validation order matters: the null test on fieldToCheck runs before its Parent is
			' read, and the same-table test runs before the identity and nullability tests, so
			' each failure reports the first rule broken.
			If fieldToCheck Is Nothing Then
				Throw New ArgumentNullException("fieldToCheck")
			ElseIf triggeringBooleanField.Parent IsNot fieldToCheck.Parent Then
				Throw New ArgumentException("triggeringBooleanField and fieldToCheck must belong to the same table.")
			ElseIf triggeringBooleanField Is fieldToCheck Then
				Throw New ArgumentException("triggeringBooleanValue must not be the field to check.")
			ElseIf Not fieldToCheck.IsNullable Then
				Throw New ArgumentException("This rule makes sense only for nullable fields.", "fieldToCheck")
			End If
			Me._TriggeringBooleanField = triggeringBooleanField
			Me._FieldToCheck = fieldToCheck
			Me._TriggeringValue = triggeringValue
			Me._NullIsError = nullIsError
		End Sub

		''' <summary>
		''' Reads the flag and the checked field from the row through the base class's default
		''' property and reports at most one error per row. Example: TriggeringValue False,
		''' NullIsError False, flag False and the field filled gives IsDBNull False, which equals
		''' NullIsError, so the row fails with the "frei bleiben" message.
		''' </summary>
		Public Overrides Sub CheckRow(ByVal args As CheckRowArgs)
			Dim b As Boolean = CBool(Me(args, TriggeringBooleanField))
			' Fails when the field's emptiness equals NullIsError: empty with NullIsError set, or
			' filled without it.
			If b = TriggeringValue AndAlso Convert.IsDBNull(Me(args, FieldToCheck)) = NullIsError Then
				Dim valueText As String
				If TriggeringValue Then
					valueText = "aktiviert"
				Else
					valueText = "deaktiviert"
				End If
				Dim recommandation As String
				' Abort produces the mandatory wording "muss"; any other action gives the softer
				' "sollte".
				If Action = RowValidatorAction.Abort Then
					recommandation = "muss"
				Else
					recommandation = "sollte"
				End If
				Dim nullAllowedText As String
				If NullIsError Then
					nullAllowedText = "ausgefüllt sein"
				Else
					nullAllowedText = "frei bleiben"
				End If
				args.ErrorMessage = String.Format("Wenn das Feld {0} {1} ist, {2} das Feld {3} {4}.", TriggeringBooleanField.FriendlyName, valueText, recommandation, FieldToCheck.FriendlyName, nullAllowedText)
				' FocusField points the caller at the checked field rather than the flag, since
				' filling or clearing it resolves the error.
				args.FocusField = FieldToCheck
			End If
		End Sub

		''' <summary>
		''' Builds the SQL Server counterpart of CheckRow as one expression added to the shared
		''' condition builder.
		''' </summary>
		Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As MiraRex.ApplicationCreator.ConditionBuilder)
			Dim conditionOn As String
			If TriggeringValue Then
				' The implication 'flag = trigger implies field check' is written as 'flag =
				' opposite OR field check'. Example with TriggeringValue True and NullIsError
				' True: ((Flag = 0) OR (Other IS NOT NULL)).
				conditionOn = "0"
			Else
				' With TriggeringValue False and NullIsError False, the result is ((Flag = 1) OR
				' (Other IS NULL)).
				conditionOn = "1"
			End If
			Dim fieldCheckText As String
			If Me.NullIsError Then
				fieldCheckText = "IS NOT NULL"
			Else
				fieldCheckText = "IS NULL"
			End If

			' Column names are inserted as they stand, and the invariant culture keeps the
			' formatting independent of the machine's locale.
			conditionBuilder.AddExpression(String.Format(Globalization.CultureInfo.InvariantCulture, "(({0} = {1}) OR ({2} {3}))", TriggeringBooleanField.Name, conditionOn, FieldToCheck.Name, fieldCheckText))
		End Sub

	End Class

End Namespace
