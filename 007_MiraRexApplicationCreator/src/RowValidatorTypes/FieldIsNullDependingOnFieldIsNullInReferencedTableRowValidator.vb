' Compares whether a field in a row is empty with whether a field in the referenced row is empty,
' using the relation chosen by CheckType. The row is referenced through a foreign-key field. The
' referenced row comes from the row cache by its Guid key. A violation sets a German message and
' the focus field on the args. The class is compiled only when CF is not defined.
#If Not CF Then
Imports MiraRex.Utilities
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowValidatorTypes
	Partial Public Class FieldIsNullDependingOnFieldIsNullInReferencedTableRowValidator
		Inherits RowValidatorBase

		Public Enum CheckType
			NullEquivalence
			NullAntivalence
			NullImplicatesNull
			NullImplicatesNotNull
			NotNullImplicatesNull
			NotNullImplicatesNotNull
		End Enum

		Private myField As Field, myReferenceField As Field, myCheck As CheckType
		Private myReferencingField As ReferenceField

		''' <summary>
		''' Shared by both constructors; field and referencingField must share a table, and
		''' referencingField must point at the table that owns referenceField.
		''' </summary>
		Private Sub NewInternal(ByVal field As Field, ByVal referenceField As Field, ByVal check As CheckType, ByVal referencingField As ReferenceField)
			'CONTRACT
			If field Is Nothing Then Throw New ArgumentNullException("field")
			If referenceField Is Nothing Then Throw New ArgumentNullException("referenceField")
			If referencingField Is Nothing Then Throw New ArgumentNullException("referencingField")
			If field.Parent IsNot referencingField.Parent Then Throw New ArgumentException("field and referencingField must belong to the same table.", "referencingField")
			If referencingField.MasterTable IsNot referenceField.Parent Then Throw New ArgumentException("referencingField.MasterTable must be referenceField.Parent")
			'/CONTRACT

			myField = field
			myReferenceField = referenceField
			myReferencingField = referencingField
			myCheck = check
		End Sub

		Public Sub New(ByVal action As RowValidatorAction, ByVal field As Field, ByVal referenceField As Field, ByVal check As CheckType, ByVal referencingField As ReferenceField)
			MyBase.New(action)

			NewInternal(field, referenceField, check, referencingField)
		End Sub

		Public Sub New(ByVal action As RowValidatorAction, ByVal field As Field, ByVal referenceField As Field, ByVal check As CheckType)
			MyBase.New(action)

			' Looks up the reference field in field's table that points at referenceField's table;
			' if the lookup yields Nothing, NewInternal throws ArgumentNullException.
			NewInternal(field, referenceField, check, field.Parent.FindReferenceField(referenceField.Parent))
		End Sub

		Public Overrides Sub CheckRow(ByVal args As CheckRowArgs)
			Dim referenceFieldValue As Object = Me(args, myReferencingField)
			If Not Convert.IsDBNull(referenceFieldValue) Then
				' An ein Fremdschlüsselfeld kann bis jetzt auch DBNull gebunden sein. 
				' Dies wird erst später im SetReferencedID gecheckt. Deshalb brauchen
				' wir hier keine Exception zu werfen.

				Dim nullInSource As Boolean = Convert.IsDBNull(Me(args, myField))
				' The foreign-key value is cast to Guid to fetch the referenced row from the row
				' cache.
				Dim nullInTarget As Boolean = Convert.IsDBNull(args.RowCache.GetRow(myReferenceField.Parent, CType(referenceFieldValue, Guid))(myReferenceField.Name))

				Dim errorOccured As Boolean = False
				' Each relation takes the referenced field as premise and the row's field as
				' conclusion. For example, NullImplicatesNotNull fails only when both are empty,
				' and NotNullImplicatesNull fails only when both are filled.
				Select Case myCheck
					Case CheckType.NullEquivalence
						errorOccured = nullInSource <> nullInTarget
					Case CheckType.NullAntivalence
						errorOccured = nullInSource = nullInTarget
					Case CheckType.NullImplicatesNull
						errorOccured = nullInTarget And Not nullInSource
					Case CheckType.NullImplicatesNotNull
						errorOccured = nullInTarget And nullInSource
					Case CheckType.NotNullImplicatesNull
						errorOccured = Not nullInTarget And Not nullInSource
					Case CheckType.NotNullImplicatesNotNull
						errorOccured = Not nullInTarget And nullInSource
				End Select

				If errorOccured Then
					Dim actionString As String = String.Empty
					Select Case Me.Action
						Case RowValidatorAction.Abort
							actionString = "muss"
						Case RowValidatorAction.Warn
							actionString = "sollte"
					End Select
					Dim valueInTarget As String
					' Abort is worded "muss" and Warn "sollte". The text asks the user to fill the
					' field if it is now empty, otherwise to leave it empty. For example,
					' NullEquivalence under Abort, with an empty referenced field and a filled
					' field, reads '... muss frei bleiben, da ... leer ist'.
					If nullInSource Then
						valueInTarget = "ausgefüllt werden"
					Else
						valueInTarget = "frei bleiben"
					End If
					Dim valueInSource As String
					If nullInTarget Then
						valueInSource = "leer"
					Else
						valueInSource = "ausgefüllt"
					End If
					args.ErrorMessage = String.Format("Das Feld '{0}' {1} {2}, da das Feld '{3}' des im Feld '{4}' gewählten Datensatzes {5} ist.", myField.FriendlyName, actionString, valueInTarget, myReferenceField.FriendlyName, myReferencingField.FriendlyName, valueInSource)
					args.FocusField = myField
				End If
			End If
		End Sub

		''' <summary>
		''' Because no expression is added, an OrNestedRowValidator containing this validator adds
		''' no condition at all, while an AndNestedRowValidator just leaves it out.
		''' </summary>
		Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder)
			' Current Implementation: No SqlServerCheckExpression
			' Could be implemented if necessary, but...
		End Sub

	End Class
End Namespace
#End If
