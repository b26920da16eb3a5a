Imports System
Imports System.Linq
Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.WinForms.Hints
Imports MiraRex.ApplicationCreator.WinForms.TableActions

''' <summary>
''' Diese Klasse stellt Routinen zur Verfügung, um Standard-Eingabemasken für die
''' zusätzlich definierten Data-Journals vorzubereiten.
''' </summary>
''' <remarks></remarks>
Public Module DefaultForms

	''' <summary>
	''' Generiert ein Standardformular für das Cache-Journal zur Bearbeitung durch
	''' den Anwender.
	''' </summary>
	''' <param name="table">Das Journal, für welches das Standardformular erzeugt werden
	''' soll.</param>
	''' <exception cref="System.ArgumentNullException"><paramref name="table">table</paramref>
	''' ist ein Null-Verweis.</exception>
	''' <remarks></remarks>
	Public Function AddMasterForm(ByVal table As TableTypes.LogTable) As MasterForm
		' Checked before any hint is added, so a null table leaves nothing half changed.
		If table Is Nothing Then Throw New ArgumentNullException("table")
		'Tabellenansicht in der Übersichtsliste platz optimieren
		table.Fields("Caption").Hints.Add(New StringFieldLayoutHint(5, True, True, True))
		'Spaltenbreite für Cache-Detailtabelle
		table.DetailTable.MessageField.Hints.Add(New StringFieldLayoutHint(5, True, True, True))

		With table.AddMasterForm
			' Only the cache journal form is marked not important, while the change-log form keeps
			' its default.
			.IsImportant = False
			.Hints.Add(New TableEditorHint(TableEditorLayoutType.SideBySide))
			' The detail form gets the same side-by-side layout as the master form.
			.DetailForms.Add(table.DetailTable).Hints.Add(New TableEditorHint(TableEditorLayoutType.SideBySide))
		End With
		Return table.MasterForm
	End Function

	''' <summary>
	''' Generiert ein Standardformular für das änderungsprotokollierende Journal zur Bearbeitung
	''' durch den Anwender.
	''' </summary>
	''' <param name="table">Das Journal, für welches das Standardformular erzeugt werden
	''' soll.</param>
	''' <exception cref="System.ArgumentNullException"><paramref name="table">table</paramref>
	''' ist ein Null-Verweis.</exception>
	''' <remarks></remarks>
	Public Function AddMasterForm(ByVal table As TableTypes.RowChangeLogTable) As MasterForm
		If table Is Nothing Then Throw New ArgumentNullException("table")
		'Tabellenansicht in der Übersichtsliste platz optimieren
		table.LoggedRowDescriptionField.Hints.Add(New StringFieldLayoutHint(2, False, False, True))
		'Spaltenbreiten in der Detailtabelle anpassen
		With table.FieldValueTable
			' Old and new value text get identical hints, so both columns are laid out alike.
			.OldValueTextField.Hints.Add(New StringFieldLayoutHint(3, False, False, True))
			.NewValueTextField.Hints.Add(New StringFieldLayoutHint(3, False, False, True))
		End With
		With table.AddMasterForm
			.Hints.Add(New TableEditorHint(TableEditorLayoutType.SideBySide))
			.DetailForms.Add(table.FieldValueTable).Hints.Add(New TableEditorHint(TableEditorLayoutType.SideBySide))
		End With
		' Collects the result fields of ChangedFieldValueDisplay calculators on link tables that
		' reference this log. References from other tables and other calculator types are dropped
		' by TryCast and the null filters.
		For Each field In table.FindDetailReferences(False, False).Select(Function(ref) TryCast(ref.Parent, TableTypes.RowChangeLogLinkTable)).Where(Function(linkTable) linkTable IsNot Nothing).SelectMany(Function(linkTable) linkTable.RuntimeCalculators, Function(linkTable, calculator) TryCast(calculator, RuntimeCalculatorTypes.ChangedFieldValueDisplay)).Where(Function(displayCalculator) displayCalculator IsNot Nothing).Select(Function(displayCalculator) displayCalculator.ResultField)
			field.Hints.Add(New StringFieldLayoutHint(10, True, True, False))
		Next
		' Lets the user undo a logged row change from this form.
		table.TableActions.Add(New UndoLoggedRowChangeAction(table))
		Return table.MasterForm
	End Function

End Module
