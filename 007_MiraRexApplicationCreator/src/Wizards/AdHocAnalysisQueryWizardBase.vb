Imports MiraRex.ApplicationCreator.AdHocAnalysis

Namespace Wizards

    ''' <summary>
    ''' Base class for wizards generating ad-hoc-analysis-queries.
    ''' </summary>
    Public MustInherit Class AdHocAnalysisQueryWizardBase
        Inherits WizardBase
        Implements IUnitTestTransacted


        ''' <summary>
        ''' Every derived wizard starts with the intro step, which offers one entry per given step
        ''' creator.
        ''' </summary>
        Protected Sub New(ByVal ParamArray firstStepCreators() As WizardStepCreator)
            MyBase.New(New IntroStep(firstStepCreators))
        End Sub

        ''' <summary>
        ''' Lets each step that implements IAdHocAnalysisQueryDefinitionCompleter add to one shared
        ''' QueryDefinition, in the order Steps returns them. The result is then stored as a new row
        ''' of the ad-hoc analysis table, together with the caption and remarks from the finish
        ''' step.
        ''' </summary>
        Protected Overrides Sub DoWork()
            Dim d As New QueryDefinition
            Dim w As WizardStepBase
            For Each w In Steps
                Dim iCompleter As IAdHocAnalysisQueryDefinitionCompleter = TryCast(w, IAdHocAnalysisQueryDefinitionCompleter)
                If iCompleter IsNot Nothing Then iCompleter.CompleteQuery(d)
            Next
            'Modell speichern:
            Dim db As DatabaseDefinition = DefaultObjects.ApplicationDescription.Database
            Dim da As New DataAccessor(db.AdHocAnalysisTable)
            Dim r As DataRow = da.AddNewRow
            ' The first step of the finish type supplies the caption and remarks. If there is
            ' none, the exception comes before SaveData, so no row is stored.
            Dim lastStep As AdHocAnalysisQueryWizardFinishStep = GetFirstStep(Of AdHocAnalysisQueryWizardFinishStep)()
            If lastStep Is Nothing Then Throw New InvalidOperationException("The last step must be an AdHocQueryWizardFinishStep.")
            r.Item(db.AdHocAnalysisTable.CaptionField.Name) = lastStep.Caption
            ' Empty remarks leave that column unset.
            If lastStep.Remarks.Length > 0 Then r.Item(db.AdHocAnalysisTable.RemarksField.Name) = lastStep.Remarks
            r.Item(db.AdHocAnalysisTable.QueryDefinitionField.Name) = d.Serialize
            ' Saves within UnitTestTransaction, which a test can set through IUnitTestTransacted.
            da.SaveData(UnitTestTransaction, True)
            ' Read only after saving, so by then the row's ID column must hold a Guid; any other
            ' type makes CType throw.
            myQueryPrimaryKey = CType(r.Item("ID"), Guid)
        End Sub

        ''' <summary>
        ''' Stays Guid.Empty until DoWork has finished.
        ''' </summary>
        Private myQueryPrimaryKey As Guid
        ''' <summary>
        ''' Primary key of the newly created query in the AdHocAnalysis table
        ''' </summary>
        Public ReadOnly Property QueryPrimaryKey() As Guid
            Get
                Return myQueryPrimaryKey
            End Get
        End Property

        Public Overrides ReadOnly Property Title() As String
            Get
                Return "Assistent für Ad-hoc-Abfragen"
            End Get
        End Property

        Public Property UnitTestTransaction() As System.Data.IDbTransaction Implements IUnitTestTransacted.UnitTestTransaction


        Private Class IntroStep
            Inherits FieldValuePairWizardStep

            ''' <summary>
            ''' The creators are only stored here and are enumerated in InitializeStep, so a null
            ''' element is reported there rather than here.
            ''' </summary>
            Public Sub New(ByVal firstStepCreators As System.Collections.Generic.IEnumerable(Of WizardStepCreator))
                MyBase.New("Willkommen")
                If firstStepCreators Is Nothing Then Throw New ArgumentNullException("firstStepCreators")
                myFirstStepCreators = firstStepCreators
            End Sub

            Public Overrides Sub InitializeStep()
                MyBase.InitializeStep()
                Description = "Dieser Assistent erstellt nach Ihren Angaben eine neue " & _
                   "Ad-hoc-Abfrage, die Sie hinterher ausführen oder anpassen können." & _
                   Environment.NewLine & Environment.NewLine & _
                   "Bedenken Sie, dass dieser Assistent nur einige Beispiele anbietet. " & _
                   "Sie selbst können beliebige Abfragen auch über andere Daten aus " & _
                   DefaultObjects.ApplicationDescription.Name & " erstellen."

                ' The value of this field is the index of the chosen entry, which GetNextStep
                ' uses.
                myQueryTypeSelectionField = New FieldTypes.EnumerationField("Abfragetyp", False)
                myQueryTypeSelectionField.FriendlyName = "Bitte wählen Sie die Art der Abfrage"

                Dim stepCreator As WizardStepCreator
                ' Each creator is invoked once, only to read the name and friendly name of the
                ' step it builds; that step object is then discarded.
                For Each stepCreator In myFirstStepCreators
                    If stepCreator Is Nothing Then Throw New ArgumentException("firstStepCreators must not contain Null values.")
                    Dim step1 As WizardStepBase = stepCreator()
                    myQueryTypeSelectionField.Entries.Add(New FieldTypes.EnumerationField.TaggedEntry(Of WizardStepCreator)(step1.Name, step1.FriendlyName, stepCreator))
                Next
                Data.Add(myQueryTypeSelectionField)
                CanGoForward = True
            End Sub

            Public Overrides Function GetNextStep() As MiraRex.ApplicationCreator.Wizards.WizardStepBase
                ' The selected index picks the entry, whose tag is its creator. Invoking the
                ' creator again builds a fresh step, e.g. value 1 runs the second creator.
                Return CType(myQueryTypeSelectionField.Entries.Item(CInt(Me.FieldValue(myQueryTypeSelectionField))), FieldTypes.EnumerationField.TaggedEntry(Of WizardStepCreator)).Tag.Invoke()
            End Function

            Private myFirstStepCreators As Generic.IEnumerable(Of WizardStepCreator)
            Private myQueryTypeSelectionField As FieldTypes.EnumerationField
        End Class

    End Class
End Namespace
