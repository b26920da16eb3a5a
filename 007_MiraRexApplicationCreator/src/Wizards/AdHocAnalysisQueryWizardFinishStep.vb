' Supplies the final page of the ad hoc query wizard: it collects a caption and remarks for the
' new query, fills the remarks in advance with a description gathered from the other wizard steps,
' and will not commit while a stored ad hoc query already uses the caption. The constructor copies
' the caption and remarks fields of the ad hoc analysis table into the step's data, and the typed
' Caption and Remarks properties read the user's values back from those copies. InitializeStep
' relies on the earlier steps having been filled in, because it asks each documenting step to
' describe its choices.
Imports MiraRex.Utilities
Imports System
Imports System.IO
Imports System.Globalization

Namespace Wizards
    Public Class AdHocAnalysisQueryWizardFinishStep
        Inherits FieldValuePairWizardStep

        Public Sub New()
            MyBase.New("Fertigstellen")
            Me.Description = "Der Assistent hat nun alle erforderlichen Angaben, um Ihre" _
            & " Abfrage zu erstellen. Bitte geben Sie einen Namen und optional Bemerkungen" _
            & " zur neuen Abfrage ein und wählen Sie dann 'Fertigstellen'."

            ' The step edits its own clones of the table's fields, and the MaxLength of the
            ' remarks clone later caps the generated description.
            Dim def As TableTypes.AdHocAnalysisQueryDefinitionTable = _
            DefaultObjects.ApplicationDescription.Database.AdHocAnalysisTable
            myCaptionField = DirectCast(def.CaptionField.Clone(False), FieldTypes.StringField)
            Me.Data.Add(myCaptionField)
            myRemarksField = DirectCast(def.RemarksField.Clone(True), FieldTypes.StringField)
            Me.Data.Add(myRemarksField)
            def = Nothing
            Me.CanFinish = True
        End Sub 'New

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            ' Try to compose remarks.
            Using sw As New StringWriter(CultureInfo.CurrentCulture)
                ' This uses a meta-assumption: All wizard steps that implement
                ' the ITextDocumenter interface are contained in the wizard and
                ' have been processed. Therefore, their documentation should be
                ' created.
                sw.WriteLine(String.Format(CultureInfo.CurrentCulture, "Diese Abfrage wurde am {0} von {1} mit dem Assistenten wie folgt erzeugt:", _
                DateTime.Now, FieldTypes.SystemUserNameField.GetCurrentUserName()))
                ' The shared writer goes to every step of the parent wizard in collection order.
                ' Steps that implement ITextDocumenter append their lines after the header, and
                ' all other steps are skipped.
                For Each s As WizardStepBase In Me.Parent.Steps
                    Dim documenter As ITextDocumenter = TryCast(s, ITextDocumenter)
                    If documenter IsNot Nothing Then
                        documenter.Document(Nothing, sw)
                    End If
                Next s
                If sw.GetStringBuilder().Length > 0 Then
                    ' Something has been written. Truncate this to the required length (of the RemarksField).
                    Dim docuString As String = sw.ToString()
                    ' The marker replaces the end of the text, so the result is exactly MaxLength
                    ' long. For example, with a MaxLength of 500, the first 469 characters are
                    ' kept and the 31-character marker is appended.
                    If docuString.Length > myRemarksField.MaxLength Then
                        docuString = docuString.Substring(0, myRemarksField.MaxLength - _
                        "... (Ende des Bemerkungsfeldes)".Length) & "... (Ende des Bemerkungsfeldes)"
                    End If
                    ' This replaces the remarks value each time InitializeStep runs, so any text
                    ' already in the field is overwritten.
                    Me.FieldValue(myRemarksField) = docuString
                End If
            End Using

        End Sub 'InitializeStep

        Public ReadOnly Property Caption() As String
            Get
                ' An unset caption comes back as an empty string, and that empty string is what
                ' CommitStep then looks up.
                Return FieldValueTyped(Of String)(myCaptionField, String.Empty)
            End Get
        End Property

        Public ReadOnly Property Remarks() As String
            Get
                Return FieldValueTyped(Of String)(myRemarksField, String.Empty)
            End Get
        End Property

        Private myCaptionField As FieldTypes.StringField

        Private myRemarksField As FieldTypes.StringField

        Public Overrides Function CommitStep() As Boolean
            If MyBase.CommitStep() Then
                ' The caption is looked up only after the base checks pass. An empty lookup result
                ' lets the step commit; any match shows an error, and the step stays open by
                ' returning False.
                Dim def As TableTypes.AdHocAnalysisQueryDefinitionTable = _
                DefaultObjects.ApplicationDescription.Database.AdHocAnalysisTable
                ' Test if a query with this caption already exists.
                If def.FindPrimaryKeys(def.CaptionField, Me.Caption, 0, False).Length = 0 Then
                    Return True
                Else
                    DisplayErrorMessage("Eine Ad-hoc-Abfrage mit dieser Bezeichnung existiert bereits. " _
                    & "Bitte geben Sie eine andere Bezeichnung an.")
                End If
                def = Nothing
            End If
            Return False
        End Function 'CommitStep

    End Class 'AdHocAnalysisQueryWizardFinishStep

End Namespace
