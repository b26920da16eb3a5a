' Warns when the field value of an existing row differs from the value it was loaded with, and can
' optionally let an empty field be filled without a warning. CheckRow compares the Original and
' Current versions of the field, only for Modified rows. On a change it writes a German warning
' with the table name, both formatted values and step-by-step advice, and focuses the field.
Imports MiraRex.Utilities

Namespace RowValidatorTypes
    Public Class FieldShouldNotBeModifiedRowValidator
        Inherits RowValidatorBase

        Private myField As Field

        ''' <summary>
        ''' Always a warning; with this constructor AllowFillingEmptyField stays False.
        ''' </summary>
        Public Sub New(ByVal field As Field)
            MyBase.New(RowValidatorAction.Warn)
            If field Is Nothing Then Throw New ArgumentNullException("field")
            myField = field
        End Sub

        Public Sub New(ByVal field As Field, ByVal allowFillingEmptyField As Boolean)
            MyBase.New(RowValidatorAction.Warn)

            If field Is Nothing Then Throw New ArgumentNullException("field")
            myField = field
            Me.AllowFillingEmptyField = allowFillingEmptyField
        End Sub

        Public Property AllowFillingEmptyField() As Boolean

        Public ReadOnly Property Field() As Field
            Get
                Return myField
            End Get
        End Property

        Public Overrides Sub CheckRow(ByVal args As CheckRowArgs)
            ' An Added row has no Original version to compare, so only Modified rows are checked.
            If args.Row.RowState = Data.DataRowState.Modified Then
                Dim valueOriginal As Object = Me(args, myField, Data.DataRowVersion.Original)
                Dim valueCurrent As Object = Me(args, myField)
                ' Despite its name, valuesAreEqual is True when the value counts as changed and a
                ' warning is due.
                Dim valuesAreEqual As Boolean
                ' Cases: empty to filled is accepted when allowed; both empty gives no warning;
                ' exactly one side empty (including filled to empty) warns. When both are filled,
                ' IComparable decides, so original 5 and current 7 compare unequal and warn.
                If Me.AllowFillingEmptyField AndAlso Convert.IsDBNull(valueOriginal) AndAlso Not Convert.IsDBNull(valueCurrent) Then
                    valuesAreEqual = False
                Else
                    If Convert.IsDBNull(valueOriginal) = Convert.IsDBNull(valueCurrent) Then
                        If Convert.IsDBNull(valueOriginal) Then
                            valuesAreEqual = False
                        Else
                            valuesAreEqual = CType(valueOriginal, IComparable).CompareTo(valueCurrent) <> 0
                        End If
                    Else
                        valuesAreEqual = True
                    End If
                End If
                If valuesAreEqual Then
                    ' Both values are formatted for display through FormatValue, using
                    ' args.Transaction.
                    args.ErrorMessage = String.Format("Sie haben das Feld {0} der Tabelle {1} in einem bereits bestehenden Datensatz von '{2}' auf '{3}' geändert." & ControlChars.NewLine & _
                     ControlChars.NewLine & _
                     "Dieses Feld sollte normalerweise nicht nachträglich geändert werden. Versehentlich vorgenommene Änderungen an diesem Feld könnten Probleme verursachen." & _
                     ControlChars.NewLine & ControlChars.NewLine & _
                     "Möglicherweise wollten Sie nicht einen vorhandenen Datensatz ändern, sondern einen neuen erfassen. In diesem Fall gehen Sie bitte so vor:" & ControlChars.NewLine & _
                     ControlChars.NewLine & _
                     "1. Brechen Sie den Vorgang ab, in dem Sie für diese Warnung ABBRECHEN wählen oder Esc drücken." & ControlChars.NewLine & _
                     "2. Machen Sie Ihre Änderungen rückgängig (z. B. durch den Befehl Ansicht/Aktualisieren oder durch Schließen des Formulars), OHNE ZU SPEICHERN." & _
                     ControlChars.NewLine & _
                     "3. Verwenden Sie zur Erfassung eines neuen Datensatzes die Schaltfläche NEU am unteren Fensterrand.", _
                     myField.FriendlyName, myField.Parent.FriendlyName, myField.FormatValue(args.Transaction, valueOriginal), myField.FormatValue(args.Transaction, valueCurrent))
                    args.FocusField = myField
                End If
            End If
        End Sub
    End Class
End Namespace
