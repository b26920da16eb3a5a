' Ties whether a nullable field may be empty to the value of an enumeration field in the same row.
' The constructors get the triggering entry, either directly or by name, and pass it through
' Check. CheckRow first decides from the enumeration value whether the rule applies, then tests
' the field against nullIsError and writes a German message. AddSqlServerCheckExpression states
' the same idea as a SQL condition chosen by CheckCondition.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowValidatorTypes
	Public Class FieldNotNullDependingOnEnumerationFieldValueRowValidator
		Inherits RowValidatorBase

		Public Enum CheckCondition
			CheckIfFieldHasTriggerValue
			CheckIfFieldHasOtherValue
			CheckIfFieldHasOtherNonNullValue
		End Enum

		''' <summary>
		''' Shared constructor validation. The entry's field must be a different field in the same
		''' table as fieldToCheck, and fieldToCheck must be nullable.
		''' </summary>
		Private Sub Check(ByVal enumerationValue As EnumerationField.Entry, ByVal fieldToCheck As Field)
			If enumerationValue Is Nothing Then
				Throw New ArgumentNullException("enumerationValue")
			End If
			If fieldToCheck Is Nothing Then
				Throw New ArgumentNullException("fieldToCheck")
			End If
			If enumerationValue.Parent.Parent IsNot fieldToCheck.Parent Then
				Throw New ArgumentException("enumerationValue's parent field and fieldToCheck must belong to the same table.")
			End If
			If enumerationValue.Parent Is fieldToCheck Then
				Throw New ArgumentException("enumerationValue's parent field must not be the field to check.")
			End If
			If Not fieldToCheck.IsNullable Then
				Throw New ArgumentException("This rule makes sense only for nullable fields.", "fieldToCheck")
			End If

			myEnumerationValue = enumerationValue
			myFieldToCheck = fieldToCheck
		End Sub

		Private myEnumerationValue As EnumerationField.Entry
		Private myFieldToCheck As Field
		Private myCondition As CheckCondition
		''' <summary>
		''' True means an empty field is the error; False means a filled field is the error.
		''' </summary>
		Private myNullIsError As Boolean

		Public Sub New(ByVal triggeringValue As EnumerationField.Entry, ByVal condition As CheckCondition, ByVal fieldToCheck As Field, ByVal nullIsError As Boolean, ByVal action As RowValidatorAction)
			MyBase.New(action)
			Check(triggeringValue, fieldToCheck)
			myCondition = condition
			myNullIsError = nullIsError
		End Sub

		Public Sub New(ByVal enumerationField As EnumerationField, ByVal triggeringValueName As String, ByVal condition As CheckCondition, ByVal fieldToCheck As Field, ByVal nullIsError As Boolean, ByVal action As RowValidatorAction)
			MyBase.New(action)
			If enumerationField Is Nothing Then
				Throw New ArgumentNullException("enumerationField")
			End If
			If String.IsNullOrEmpty(triggeringValueName) Then
				Throw New ArgumentNullException("triggeringValueName")
			End If
			' The entry is taken from Entries by name and then goes through the same checks as in
			' the other constructor.
			Check(enumerationField.Entries(triggeringValueName), fieldToCheck)
			myCondition = condition
			myNullIsError = nullIsError
		End Sub

		Public Overrides Sub CheckRow(ByVal args As CheckRowArgs)
			Dim enumerationValue As Object = Me(args, myEnumerationValue.Parent)
			Dim checkEnumerationsValueNow As Boolean

			' An empty enumeration field triggers the rule only for CheckIfFieldHasOtherValue,
			' which is what sets it apart from CheckIfFieldHasOtherNonNullValue.
			If Convert.IsDBNull(enumerationValue) Then
				checkEnumerationsValueNow = (myCondition = CheckCondition.CheckIfFieldHasOtherValue)
			Else
				' Equality with the trigger is compared to "condition is
				' CheckIfFieldHasTriggerValue". For that condition a match triggers the rule; for
				' the two other conditions a mismatch does. For example, trigger 2 and value 5
				' trigger only the two "other" conditions.
				checkEnumerationsValueNow = (myEnumerationValue.Value.Equals(enumerationValue) = (myCondition = CheckCondition.CheckIfFieldHasTriggerValue))
			End If

			If checkEnumerationsValueNow Then
				'Soll das Feld denn wirklich was enthalten?
				If Convert.IsDBNull(Me(args, myFieldToCheck)) = myNullIsError Then

					Dim isOrIsNot As String = String.Empty
					Select Case myCondition
						Case CheckCondition.CheckIfFieldHasTriggerValue
							isOrIsNot = "auf"
						Case CheckCondition.CheckIfFieldHasOtherValue
							isOrIsNot = "nicht auf"
						Case CheckCondition.CheckIfFieldHasOtherNonNullValue
							isOrIsNot = "ausgefüllt und auf etwas anderes als"
					End Select


					Dim actionText As String
					If Me.Action = RowValidatorAction.Abort Then actionText = "muss" Else actionText = "sollte"

					Dim isNullAction As String
					If myNullIsError Then isNullAction = "ausgefüllt sein" Else isNullAction = "frei bleiben"

					args.ErrorMessage = String.Format("Wenn das Feld {0} {1} {2} eingestellt ist, {3} das Feld {4} {5}.", myEnumerationValue.Parent.FriendlyName, isOrIsNot, myEnumerationValue.FriendlyName, actionText, myFieldToCheck.FriendlyName, isNullAction)
					args.FocusField = myFieldToCheck
				End If
			End If
		End Sub

		Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder)
			Dim isNotNull As String = String.Empty
			' Check already rejects non-nullable fields, so this prefix is always added.
			If myFieldToCheck.IsNullable Then
				isNotNull = myEnumerationValue.Parent.Name & " IS NULL OR "
			End If

			Dim isNullAction As String
			If myNullIsError Then isNullAction = "IS NOT NULL" Else isNullAction = "IS NULL"

			Dim checkFormat As String = String.Empty
			Select Case Me.myCondition
				Case CheckCondition.CheckIfFieldHasTriggerValue
					' With enumeration E, trigger value 2, field F and nullIsError True, this
					' gives "E IS NULL OR E <> 2 OR F IS NOT NULL".
					checkFormat = "{0}{1} <> {2} OR {3} {4}"
				Case CheckCondition.CheckIfFieldHasOtherValue
					checkFormat = "({1} IS NOT NULL AND {1} = {2}) OR {3} {4}"
				Case CheckCondition.CheckIfFieldHasOtherNonNullValue
					checkFormat = "{0}{1} = {2} OR {3} {4}"
			End Select

			conditionBuilder.AddExpression(String.Format(checkFormat, isNotNull, myEnumerationValue.Parent.Name, myEnumerationValue.Value, myFieldToCheck.Name, isNullAction))
		End Sub
	End Class
End Namespace
