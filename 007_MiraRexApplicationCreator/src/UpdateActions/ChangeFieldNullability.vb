Option Strict On
Option Explicit On

Imports MiraRex.ApplicationCreator.SqlServer

Namespace UpdateActions

	''' <summary>
	''' Switches a column between NULL and NOT NULL. Requesting the state the column already has
	''' throws.
	''' </summary>
	Public Class ChangeFieldNullability
		Inherits RecursiveUpdateActionBase

		Private myField As Field

		Public Sub New(ByVal field As Field, ByVal newIsNullable As Boolean)
			MyBase.New(field.Parent.Parent.Parent)

			'Prüfen, ob ein System-Feld übergeben wurde
			If field.IsSystemField Then Throw New InvalidOperationException("ChangeFieldNullability cannot be used for SystemFields.")

			If field.IsNullable Then
				'Prüfen, ob das Feld nicht erneut in Null geändert werden soll
				If newIsNullable Then Throw New InvalidOperationException(String.Format("Field {0}.{1} is already nullable.", field.Parent.Name, field.Name))
			Else
				'Prüfen, ob das Feld nicht erneut NOT NULL gesetzt werden soll
				If Not newIsNullable Then Throw New InvalidOperationException(String.Format("Field {0}.{1} is already not nullable.", field.Parent.Name, field.Name))
			End If


			Me.myField = field
			' The model is changed before Check, so the table is validated with the new setting.
			Me.myField.IsNullable = newIsNullable

			Try
				Me.myField.Parent.Check()
			Catch
				Me.myField.IsNullable = Not newIsNullable
				Throw
			End Try

			Dim indexes As New List(Of Index)
			' The check constraint is dropped before ALTER COLUMN and re-added afterwards from the
			' changed field.
			Me.SubActions.Add(New RemoveFieldCheckConstraint(Me.myField))

			' Indexes containing the column are dropped before the ALTER and are
			' re-added after it.
			For Each fieldIndex As Index In Me.myField.Parent.Indexes
				If fieldIndex.Contains(Me.myField) Then
					indexes.Add(fieldIndex)
				End If
			Next
			For Each indexToRemove As Index In indexes
				Me.SubActions.Add(New RemoveIndex(indexToRemove, CommandTimeoutSeconds, True))
			Next

			Dim isNullableString As String
			If newIsNullable Then
				isNullableString = "NULL"
			Else
				isNullableString = "NOT NULL"
			End If
			' ALTER COLUMN replaces the whole column definition, so the type has to be restated
			' along with the nullability.
			Me.SubActions.Add(New DirectSql(Me.myField.Parent.Parent.Parent, String.Format("ALTER TABLE {0} ALTER COLUMN {1} {2} {3};", SqlScriptCreator.GetNativeTableName(Me.myField.Parent), Me.myField.Name, Me.myField.SqlServerTypeName, isNullableString)))

			For Each indexToAdd As Index In indexes
				Me.SubActions.Add(New AddIndex(field.Parent, indexToAdd))
			Next
			Me.SubActions.Add(New AddFieldCheckConstraint(Me.myField))

			'update views
			field.Parent.ResetViews()
		End Sub
	End Class

End Namespace
