Imports MiraRex.ApplicationCreator.AdHocAnalysis
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowValidatorTypes
	''' <summary>
	''' Checks that fieldToCheck is empty or filled depending on a boolean that may sit in another
	''' table. That table is reached through referencingField or through the shortest reference
	''' path, and the boolean is read by a query at check time.
	''' </summary>
	Public Class FieldIsNullDependingOnBooleanFieldInReferencedTableRowValidator
		Inherits RowValidatorBase

		Public Enum CheckType
			FalseDemandsNotNull

			FalseDemandsNull

			TrueDemandsNotNull

			TrueDemandsNull

			TrueEquivalentNotNull

			TrueEquivalentNull
		End Enum

		''' <summary>
		''' Shared by both constructors. A given referencingField must sit in the same table as
		''' fieldToCheck, and its target table becomes the root of the query.
		''' </summary>
		Private Sub NewInternal(ByVal fieldToCheck As Field, ByVal booleanField As BooleanField, ByVal check As CheckType, ByVal referencingField As ReferenceField)
			If fieldToCheck Is Nothing Then
				Throw New ArgumentNullException("fieldToCheck")
			End If
			If booleanField Is Nothing Then
				Throw New ArgumentNullException("booleanField")
			End If

			If referencingField IsNot Nothing AndAlso fieldToCheck.Parent IsNot referencingField.Parent Then
				Throw New ArgumentException("field and referencingField must belong to the same table.", "referencingField")
			End If

			myFieldToCheck = fieldToCheck
			myBooleanField = booleanField
			myCheck = check


			' currentNode ends on the node for booleanField's table. The boolean is then added as
			' the only displayed column, so column 0 of the reader is that boolean.
			Dim masterTable As Table
			Dim currentNode As TableNodeBase

			If referencingField Is Nothing Then
				masterTable = fieldToCheck.Parent
				currentNode = Nothing
			Else
				'Dieses Query braucht man, um zu prüfen, ob in der Zieldatei
				'der kontrollierende Wert eingeschaltet ist.
				'Erster Schritt: Wir holen aus der Hauptdatei (also auch
				'der Datei, in der der zu kontrollierende Wert abgelegt ist)
				'den Fremdschlüssel mit allen benötigten Verknüpfungen zur
				'Ziel-Tabelle.
				masterTable = referencingField.MasterTable


				'Hier kopieren wir quasi die Verknüpfung zur Zieldatei
				'vorne in unser Query rein - das ist zwar großer Mist,
				'aber wenn EF das auch kann, liegt die Wahrheit
				'definitiv nicht dort, wo ich glaube...
				myQuery = New QueryDefinition(referencingField.MasterTable, False)
				myCondition = New EqualsCondition()
				myQuery.Root.FieldInfos.Add("ID").Conditions.Add(myCondition)
				currentNode = myQuery.Root

				myReferencingField = referencingField
			End If

			'Schauen, ob der kontrollierende Wert in einem fremden
			'Datensatz liegt und uns den Weg dorthin suchen...
			If referencingField Is Nothing OrElse Not referencingField.MasterTable Is booleanField.Parent Then
				'...denn nur, wenn er in einer anderen Tabelle abgespeichert 
				'ist, brauchen wir den Trick.
				Dim links() As ReferenceField = masterTable.FindShortestPath(booleanField.Parent, True, False)
				' If neither search finds a path, links stays Nothing and the loop below throws.
				If links Is Nothing Then
					links = masterTable.FindShortestPath(booleanField.Parent, True, True)
				End If

				' When no referencingField was given, the first link on the path becomes the value
				' read from the row.
				For Each eachLink As ReferenceField In links
					If myReferencingField Is Nothing Then myReferencingField = eachLink

					' The first link starts the query, filtered by ID equal to the row's link
					' value. Later links are left joins, so a missing target gives a null boolean
					' rather than no row.
					If currentNode Is Nothing Then
						myQuery = New QueryDefinition(eachLink.MasterTable, False)
						myCondition = New EqualsCondition()
						myQuery.Root.FieldInfos.Add("ID").Conditions.Add(myCondition)
						currentNode = myQuery.Root
					Else
						Dim newNode As ReferenceNodeBase = currentNode.Nodes.Add(eachLink.MasterTable)
						newNode.JoinType = ReferenceNodeJoinType.LeftJoin
						currentNode = newNode
					End If
				Next
			End If

			currentNode.FieldInfos.Add(booleanField).DisplayValue = True
		End Sub

		Private myFieldToCheck As Field
		Private myBooleanField As BooleanField
		Private myReferencingField As ReferenceField
		Private myQuery As QueryDefinition
		Private myCondition As EqualsCondition
		Private myCheck As CheckType

		Public Sub New(ByVal action As RowValidatorAction, ByVal fieldToCheck As Field, ByVal booleanField As BooleanField, ByVal check As CheckType, ByVal referencingField As ReferenceField)
			MyBase.New(action)
			NewInternal(fieldToCheck, booleanField, check, referencingField)
		End Sub

		Public Sub New(ByVal action As RowValidatorAction, ByVal fieldToCheck As Field, ByVal booleanField As BooleanField, ByVal check As CheckType)
			MyBase.New(action)
			NewInternal(fieldToCheck, booleanField, check, Nothing)
		End Sub

		Public Overrides Sub CheckRow(ByVal args As CheckRowArgs)
			' Without a linked record there is nothing to look up, so the row passes.
			Dim linkValue As Object = Me(args, myReferencingField)

			If Not Convert.IsDBNull(linkValue) Then
				Dim fieldToCheckIsNull As Boolean = Convert.IsDBNull(Me(args, myFieldToCheck))

				myCondition.Value = linkValue
				Using reader As IDataReader = myQuery.ExecuteReader(args.Transaction)
					' No row or a null boolean skips the check, so an unset switch never raises an
					' error.
					If reader.Read AndAlso Not Convert.IsDBNull(reader(0)) Then
						Dim booleanIsTrue As Boolean = CBool(reader(0))
						Dim isError As Boolean = False
						' The Equivalent checks fail both ways. For example, TrueEquivalentNotNull
						' reports a filled field while the switch is off and an empty one while it
						' is on.
						Select Case myCheck
							Case CheckType.FalseDemandsNotNull
								isError = Not booleanIsTrue And fieldToCheckIsNull
							Case CheckType.FalseDemandsNull
								isError = Not booleanIsTrue And Not fieldToCheckIsNull
							Case CheckType.TrueDemandsNotNull
								isError = booleanIsTrue And fieldToCheckIsNull
							Case CheckType.TrueDemandsNull
								isError = booleanIsTrue And Not fieldToCheckIsNull
							Case CheckType.TrueEquivalentNotNull
								isError = Not (booleanIsTrue = Not fieldToCheckIsNull)
							Case CheckType.TrueEquivalentNull
								isError = Not (booleanIsTrue = fieldToCheckIsNull)
						End Select

						If isError Then
							Dim actionText As String = String.Empty
							Select Case Me.Action
								Case RowValidatorAction.Warn
									actionText = "sollte"
								Case RowValidatorAction.Abort
									actionText = "muss"
							End Select

							Dim notNullAction As String
							' An error means the field's present state is wrong, so the message
							' asks for the opposite state.
							If fieldToCheckIsNull Then
								notNullAction = "ausgefüllt werden"
							Else
								notNullAction = "frei bleiben"
							End If

							Dim switchValue As String
							If booleanIsTrue Then
								switchValue = "eingeschaltet"
							Else
								switchValue = "ausgeschaltet"
							End If

							args.ErrorMessage = String.Format("Das Feld '{0}' {1} {2}, da das Feld '{3}' der Datei '{4}' laut dem im Feld '{5}' gewählten Datensatz {6} ist.", myFieldToCheck.FriendlyName, actionText, notNullAction, myBooleanField.FriendlyName, myBooleanField.Parent.FriendlyName, myReferencingField.FriendlyName, switchValue)
							args.FocusField = myFieldToCheck
						End If
					End If
				End Using
			End If
		End Sub

		Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder)
			'Man könnte hier eigentlich schreiben:
			'QBKundentarif.x = 0 OR Position = 0 OR Kunde1.IstImEuroRaum = 1
			'aber Position = 0 könnte ja auch erlaubt sein...
		End Sub

		''' <summary>
		''' Exposes the generated SQL and the chosen link for tests.
		''' </summary>
		Public Function GetQuerySqlForUnitTests() As String
			Return myQuery.GetSqlStatement(SqlStatementStyles.None)
		End Function

		Public ReadOnly Property ReferencingFieldForUnitTests() As ReferenceField
			Get
				Return myReferencingField
			End Get
		End Property

	End Class

End Namespace
