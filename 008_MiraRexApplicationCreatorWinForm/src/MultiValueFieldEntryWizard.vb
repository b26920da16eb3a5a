' A one-step wizard that lets the user pick the set of values for a multi-valued field. The shared
' factory first turns the current value into an object array, either by casting it or by
' deserializing it. It then picks one of four private step classes from the field's template: a
' reference to a large table, a reference to a small table, an enumeration, or any other type.
' Each step fills its list from the current values in InitializeStep and checks the whole
' selection against the multi-value field in CommitStep. DoWork copies that step's selection
' through the private interface, and GetChosenData hands out a copy of it.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.Utilities.Collections
Imports MiraRex.ApplicationCreator.WinForms.Hints

''' <summary>
''' Wizard for entering <see cref="MultiValueField" /> data.
''' </summary>
Public Class MultiValueFieldEntryWizard
    Inherits WizardBase

    ''' <summary>
    ''' Step name shared by all four step classes, since the wizard always contains exactly one of
    ''' them.
    ''' </summary>
    Private Const WizardStepName As String = "Auswahl"
    ''' <summary>
    ''' Lets DoWork read the selection without knowing which step class the factory built; every
    ''' implementation returns Nothing instead of an empty array when nothing is selected.
    ''' </summary>
    Private Interface IMultiValueStep

        Function GetData() As Object()

    End Interface

    ''' <summary>
    ''' Check list of every usable row of the referenced master table, for tables not marked as
    ''' expecting many rows.
    ''' </summary>
    Private Class SmallReferenceStep

        Inherits CheckableStringCollectionWizardStep
        Implements IMultiValueStep

        Private myField As MultiValueField
        Private myReference As ReferenceField
        Private myChoosenValues As Object()

        Public Sub New(field As MultiValueField, choosenValues As Object())
            MyBase.New(WizardStepName)

            If field Is Nothing Then Throw New ArgumentNullException("field")
            If choosenValues Is Nothing Then Throw New ArgumentNullException("choosenValues")

            myField = field
            ' The cast throws if the template is not a ReferenceField; the factory only builds
            ' this step when it is.
            myReference = CType(myField.Template, ReferenceField)
            myChoosenValues = choosenValues
        End Sub

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            FriendlyName = myField.FriendlyName

            ' Loads the entire master table, which is why the factory sends tables expecting many
            ' rows to LargeReferenceValueStep instead.
            Dim accessor As New DataAccessor(myReference.MasterTable)
            accessor.LoadData()

            For Each row As DataRow In accessor.FirstTable.Rows
                Dim id As Guid = CType(row("ID"), Guid)
                ' Rows whose ID fails the reference's own validation are left out, so a previously
                ' chosen ID that now fails is no longer listed and is dropped on commit.
                If myReference.GetValueErrorMessage(id).Length = 0 Then
                    ' Array.IndexOf compares with Equals, so a boxed Guid in the chosen values
                    ' matches the row ID and the entry starts checked.
                    Data.Add(New PrimaryKeyBooleanPair(id, myReference.MasterTable.RowDescription(id))).Checked = Array.IndexOf(myChoosenValues, id) >= 0
                End If
            Next

            CanFinish = True
        End Sub

        ''' <summary>
        ''' Collects the IDs of the checked entries in list order; for example, two checked rows
        ''' give a two-element array of Guids, and none gives Nothing.
        ''' </summary>
        Private Function GetResultData() As Object()
            Dim checked As IList(Of TextBooleanPair) = Me.GetCheckedEntries()
            If checked.Count = 0 Then Return Nothing

            Dim l As Object() = New Object(checked.Count - 1) {}

            Dim i As Integer
            ' The cast to PrimaryKeyBooleanPair holds because InitializeStep adds only that type
            ' to Data.
            For Each pair As PrimaryKeyBooleanPair In checked
                l(i) = pair.Id
                i += 1
            Next

            Return l
        End Function

        ''' <summary>
        ''' Runs the base commit first, then validates the whole array with the multi-value field.
        ''' Nothing is passed when nothing is checked, so the field decides whether an empty
        ''' selection is allowed. On an error the message is shown and the step stays open.
        ''' </summary>
        Public Overrides Function CommitStep() As Boolean
            If MyBase.CommitStep Then
                Dim result As Object() = GetResultData()
                Dim errorMessage As String = myField.GetValueErrorMessage(result)
                If errorMessage.Length = 0 Then
                    Return True
                Else
                    DisplayErrorMessage(errorMessage)
                End If
            End If

            Return False
        End Function

        Public Function GetData() As Object() Implements IMultiValueStep.GetData
            Return GetResultData()
        End Function

    End Class

    ''' <summary>
    ''' Shows enumeration entries as a checkable table and can offer a button for adding new entries
    ''' through a hint on the enumeration field.
    ''' </summary>
    Private Class EnumerationStep

        Inherits CheckableTabularDataCollectionWizardStep
        Implements IMultiValueStep

        Private myField As MultiValueField
        Private myEnumerationField As EnumerationField
        Private myChoosenValues As Object()
        ''' <summary>
        ''' Set only when the add-entry hint exists; otherwise it stays Nothing and the change
        ''' handler never matches it.
        ''' </summary>
        Private myAddEntryField As EnumerationField
        ''' <summary>
        ''' Computed in InitializeStep and read by AddEntryData, so entries can only be added after
        ''' the columns are set up.
        ''' </summary>
        Private myIncludeBitmapColumnForEnumerationEntryIcons As Boolean

        Public Sub New(field As MultiValueField, choosenValues As Object())
            ' Starts with no columns; InitializeStep adds them, because the icon and description
            ' columns depend on the entries.
            MyBase.New(WizardStepName, New Field() {})

            If field Is Nothing Then Throw New ArgumentNullException("field")
            If choosenValues Is Nothing Then Throw New ArgumentNullException("choosenValues")

            myField = field
            myEnumerationField = CType(field.Template, EnumerationField)
            myChoosenValues = choosenValues
        End Sub

        ''' <summary>
        ''' Builds a row whose values follow the column order: value, then the icon if any entry has
        ''' one, then the name and the description. Returns Nothing, and adds no row, when the entry
        ''' fails the enumeration's validation.
        ''' </summary>
        Private Function AddEntryData(entry As EnumerationField.Entry, checked As Boolean) As CheckableTabularObjectData
            If myEnumerationField.GetValueErrorMessage(entry.Value).Length = 0 Then
                Dim values As Object()
                If myIncludeBitmapColumnForEnumerationEntryIcons Then
                    Dim iconHint As EnumerationFieldEntryIconHint = entry.Hints.OfType(Of EnumerationFieldEntryIconHint).FirstOrDefault
                    ' The icon image is cloned, so the row holds its own Image rather than the
                    ' hint's instance.
                    values = New Object() {entry.Value, If(iconHint Is Nothing, Nothing, CType(iconHint.Image.Clone, Image)), entry.FriendlyName, entry.Description}
                Else
                    values = New Object() {entry.Value, entry.FriendlyName, entry.Description}
                End If

                Dim result As New CheckableTabularObjectData(values)
                result.Checked = checked

                Data.Add(result)
                Return result
            Else
                Return Nothing
            End If
        End Function

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            FriendlyName = myField.FriendlyName

            ' Spalten anlegen
            ColumnFields.Add(New IntegerField("Value", False, 0, Int32.MaxValue) With {.UserInterface = Field.UserInterfaceOption.Hidden})
            ' True as soon as at least one entry carries an icon hint; only then is the icon
            ' column added.
            myIncludeBitmapColumnForEnumerationEntryIcons = myEnumerationField.Entries.Where(Function(entry As EnumerationField.Entry) entry.Hints.OfType(Of EnumerationFieldEntryIconHint).FirstOrDefault IsNot Nothing).FirstOrDefault IsNot Nothing
            If myIncludeBitmapColumnForEnumerationEntryIcons Then
                ColumnFields.Add(New BitmapAttachmentField("Icon", True) With {.FriendlyName = " "})
            End If
            ColumnFields.Add(New StringField("Bezeichnung", False, 1, 1000))
            ' The description column is added only when at least one entry has a non-empty
            ' description.
            If myEnumerationField.Entries.Where(Function(item As EnumerationField.Entry) item.Description.Length > 0).FirstOrDefault IsNot Nothing Then
                ColumnFields.Add(New StringField("Beschreibung", True, 1, 4000))
            End If

            ' Daten eintragen
            For Each entry As EnumerationField.Entry In myEnumerationField.Entries
                ' Contains compares with Equals against the current values, so previously chosen
                ' entries start checked.
                AddEntryData(entry, myChoosenValues.Contains(entry.Value))
            Next

            ' Möglichkeit zum Eintrag neuer Einträge
            Dim addEntryCommandHint As EnumerationFieldMultiValueWizardAddEntryHint = myEnumerationField.Hints.FindFirst(Of EnumerationFieldMultiValueWizardAddEntryHint)()
            If addEntryCommandHint IsNot Nothing Then
                ' A single-choice field with one button, placed below the table; clicking it
                ' raises AdditionalFieldValueChanged.
                myAddEntryField = New EnumerationField("AddEntry", True)
                With myAddEntryField
                    .FriendlyName = "Eintrag ergänzen"
                    .Entries.Add("AddEntry", addEntryCommandHint.AddEntryCommandFriendlyName).Description = addEntryCommandHint.AddEntryCommandDescription
                End With
                myAddEntryField.Hints.Add(New EnumerationFieldLayoutHint(EnumerationFieldLayoutHint.LayoutStyle.ButtonsHorizontalAutoSized))
                AdditionalFieldData.Add(myAddEntryField)
            End If

            CanFinish = True
        End Sub

        ''' <summary>
        ''' Reacts only to the add-entry button getting a value; changes to any other additional
        ''' field are ignored.
        ''' </summary>
        Private Sub EnumerationStep_AdditionalFieldValueChanged(sender As Object, e As FieldValuePairCollection.PairValueChangedEventArgs) Handles MyBase.AdditionalFieldValueChanged
            If e.Pair.Field Is myAddEntryField And Not e.Pair.IsDBNull Then
                ' Resets the button field so the selection does not persist and a later click
                ' registers as a new change.
                e.Pair.Value = Nothing

                ' Es wurde ein neuer Eintrag angefordert
                Dim newEntry As EnumerationField.Entry = myEnumerationField.Hints.FindFirst(Of EnumerationFieldMultiValueWizardAddEntryHint).AddEntry(myEnumerationField)
                If newEntry IsNot Nothing Then
                    ' The new entry starts checked. If it fails validation, AddEntryData returns
                    ' Nothing and no event is raised.
                    Dim entryData As CheckableTabularObjectData = AddEntryData(newEntry, True)
                    If entryData IsNot Nothing Then
                        MyBase.OnUnderlyingDataEntryAdded(New CheckableTabularDataCollectionWizardStep.UnderlyingDataEntryAddedEventArgs(entryData))
                    End If
                Else
                    ' The base step is still notified, with Nothing, when the hint created no
                    ' entry.
                    MyBase.OnUnderlyingDataEntryAdded(New CheckableTabularDataCollectionWizardStep.UnderlyingDataEntryAddedEventArgs(Nothing))
                End If
            End If
        End Sub

        Public Overrides Function CommitStep() As Boolean
            If MyBase.CommitStep Then
                Dim errorMessage As String = myField.GetValueErrorMessage(GetData)
                If errorMessage.Length = 0 Then
                    Return True
                Else
                    DisplayErrorMessage(errorMessage)
                End If
            End If

            Return False
        End Function

        Public Function GetData() As Object() Implements IMultiValueStep.GetData
            Dim checked As CheckableTabularDataBaseCollection = Me.GetCheckedData()
            ' Column 0 is the hidden value column, so the result is the raw enumeration values in
            ' table order.
            Dim result As Object() = checked.Select(Function(item As CheckableTabularDataBase) item.GetColumnData(0, Nothing)).ToArray
            If result.Length = 0 Then Return Nothing
            Return result
        End Function

    End Class

    ''' <summary>
    ''' Free add/remove list for templates that are neither references nor enumerations; each
    ''' entry's Tag holds the raw value.
    ''' </summary>
    Private Class ArbitraryValueStep

        Inherits AddRemoveValuesWizardStep
        Implements IMultiValueStep

        Private myField As MultiValueField
        Private myChoosenValues As Object()

        Public Sub New(field As MultiValueField, choosenValues As Object())
            MyBase.New(WizardStepName, field.Template)

            If choosenValues Is Nothing Then Throw New ArgumentNullException("choosenValues")

            myField = field
            myChoosenValues = choosenValues
        End Sub

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            FriendlyName = myField.FriendlyName

            For Each valueObject In myChoosenValues
                Dim value = valueObject
                ' The template formats each value for display, while the raw value is kept in the
                ' entry for GetResultData.
                Data.Add(New AddRemoveValuesWizardStepEntry(value, myField.Template.FormatValue(value)))
            Next

            CanFinish = True
        End Sub

        ''' <summary>
        ''' Reads the Tags in list order; an empty list gives Nothing, matching the other steps.
        ''' </summary>
        Private Function GetResultData() As Object()
            If Data.Count = 0 Then Return Nothing

            Dim l As Object() = New Object(Data.Count - 1) {}

            Dim i As Integer
            For i = 0 To Data.Count - 1
                l(i) = Data(i).Tag
            Next

            Return l
        End Function

        Public Overrides Function CommitStep() As Boolean
            If MyBase.CommitStep Then
                Dim result As Object() = GetResultData()
                Dim errorMessage As String = myField.GetValueErrorMessage(result)
                If errorMessage.Length = 0 Then
                    Return True
                Else
                    DisplayErrorMessage(errorMessage)
                End If
            End If

            Return False
        End Function

        Public Function GetData() As Object() Implements IMultiValueStep.GetData
            Return GetResultData()
        End Function

    End Class

    ''' <summary>
    ''' Add/remove list for references to master tables that expect many rows, so the table is not
    ''' loaded in full as SmallReferenceStep does.
    ''' </summary>
    Private Class LargeReferenceValueStep

        Inherits AddRemoveLargeReferenceValuesWizardStep
        Implements IMultiValueStep

        Private myField As MultiValueField
        Private myChoosenValues As Object()

        Public Sub New(field As MultiValueField, choosenValues As Object())
            MyBase.New(WizardStepName, CType(field.Template, ReferenceField))

            If choosenValues Is Nothing Then Throw New ArgumentNullException("choosenValues")

            myField = field
            myChoosenValues = choosenValues
        End Sub

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            FriendlyName = myField.FriendlyName

            ' Seeds the list the same way ArbitraryValueStep does, showing the template's text for
            ' each chosen ID.
            For Each valueObject In myChoosenValues
                Dim value = valueObject
                Data.Add(New AddRemoveValuesWizardStepEntry(value, myField.Template.FormatValue(value)))
            Next

            CanFinish = True
        End Sub

        Private Function GetResultData() As Object()
            If Data.Count = 0 Then Return Nothing

            Dim l As Object() = New Object(Data.Count - 1) {}

            Dim i As Integer
            For i = 0 To Data.Count - 1
                l(i) = Data(i).Tag
            Next

            Return l
        End Function

        Public Overrides Function CommitStep() As Boolean
            If MyBase.CommitStep Then
                Dim result As Object() = GetResultData()
                Dim errorMessage As String = myField.GetValueErrorMessage(result)
                If errorMessage.Length = 0 Then
                    Return True
                Else
                    DisplayErrorMessage(errorMessage)
                End If
            End If

            Return False
        End Function

        Public Function GetData() As Object() Implements IMultiValueStep.GetData
            Return GetResultData()
        End Function

    End Class

    ''' <summary>
    ''' Picks the step class from the template type; reference fields are split further by
    ''' ManyRowsExpected.
    ''' </summary>
    Private Shared Function GetFirstStepDependingOnField(field As MultiValueField, currentValue As Object) As WizardStepBase
        If field Is Nothing Then Throw New ArgumentNullException("field")
        Dim template As Field = field.Template
        Dim currentArrayValue As Object() = Nothing
        ' Both Nothing and DBNull leave the array unset and end up as an empty selection.
        If currentValue IsNot Nothing AndAlso Not Convert.IsDBNull(currentValue) Then
            currentArrayValue = TryCast(currentValue, Object())
            If currentArrayValue Is Nothing Then
                ' A value that is not already an object array is treated as the field's serialized
                ' form; the cast throws if the field is not a SerializableValueField(Of Object()).
                currentArrayValue = CType(field, SerializableValueField(Of Object())).Deserialize(currentValue)
            End If
        End If
        If currentArrayValue Is Nothing Then
            currentArrayValue = New Object() {}
        End If

        Dim refField As ReferenceField = TryCast(template, ReferenceField)
        If Not refField Is Nothing Then
            If refField.MasterTable.ManyRowsExpected Then
                Return New LargeReferenceValueStep(field, currentArrayValue)
            Else
                Return New SmallReferenceStep(field, currentArrayValue)
            End If
        ElseIf TypeOf template Is EnumerationField Then
            Return New EnumerationStep(field, currentArrayValue)
        Else
            Return New ArbitraryValueStep(field, currentArrayValue)
        End If
    End Function

    ''' <summary>
    ''' Stays Nothing until DoWork runs, and also when the step reported an empty selection.
    ''' </summary>
    Private myChosenData As Object()

    Public Sub New(field As MultiValueField, currentValue As Object)
        ' The factory runs before the base constructor, so the wizard always starts with its
        ' single, already built step.
        MyBase.New(GetFirstStepDependingOnField(field, currentValue))
    End Sub

    Protected Overrides Sub DoWork()
        ' Steps(0) is the only step. Every class the factory builds implements IMultiValueStep, so
        ' this cast cannot fail.
        myChosenData = CType(Steps(0), IMultiValueStep).GetData
    End Sub

    Public Overrides ReadOnly Property Title As String
        Get
            Return "Bitte wählen Sie"
        End Get
    End Property
    
    ''' <summary>
    ''' Returns a clone so callers cannot change the stored selection; before DoWork or after an
    ''' empty selection it returns an empty array rather than Nothing.
    ''' </summary>
    Public Function GetChosenData() As Object()
        If myChosenData Is Nothing Then
            Return New Object() {}
        Else
            Return CType(myChosenData.Clone, Object())
        End If
    End Function

End Class
