Option Strict On
Option Explicit On

Namespace UpdateActions

	''' <summary>
	''' Entfernen eines bestehenden RowValidators. Dabei werden automatisch nachfolgende RowValidators entfernt und wieder hinzugefügt.
	''' </summary>
	Public Class RemoveRowValidator
		Inherits RecursiveUpdateActionBase

		''' <summary>
		''' Constructor
		''' </summary>
		''' <param name="table">Tabelle mit dem zu entfernenden RowValidator.</param>
		''' <param name="validator">Zu entfernender RowValidator.</param>
		Public Sub New(ByVal table As Table, ByVal validator As RowValidatorBase)
			MyBase.New(table.Parent.Parent)
			If validator Is Nothing Then Throw New ArgumentNullException("validator")
			If Not (table.RowValidators.Contains(validator)) Then Throw New ArgumentException(String.Format("This RowValidator is not a member of table {0}.", table.Name), "validator")

			' Validators after the target are collected here in removal order, so popping re-adds
			' them in their original order. Example: list A, B, C, D with B removed: D, C and B
			' are removed, then C and D are re-added.
			Dim toAdd As New Stack(Of RowValidatorBase)
			Do
				' The list is read again on each pass, so the loop only advances if adding a
				' RemoveLastRowValidator shortens table.RowValidators.
				If table.RowValidators.Count = 0 Then
					'no more row validators to be removed
					Exit Do
				End If
				'at least one row validator remains
				Dim nextValidator As RowValidatorBase = table.RowValidators(table.RowValidators.Count - 1) 'ruft immer den letzten RowValidator aus der Liste ab
				' Removal always takes the last validator, so every validator after the target
				' must be removed first.
				SubActions.Add(New RemoveLastRowValidator(table))
				If nextValidator Is validator Then
					'the validator has just been removed, so stop here
					Exit Do
				End If
				'this row validator has to be re-added later, so it is added to our todo list
				toAdd.Push(nextValidator)
			Loop

			'now that all row validators that have been added later have been removed, they must be re-added
			Do Until toAdd.Count = 0
				SubActions.Add(New AddRowValidator(table, toAdd.Pop()))
			Loop
		End Sub

	End Class

End Namespace
