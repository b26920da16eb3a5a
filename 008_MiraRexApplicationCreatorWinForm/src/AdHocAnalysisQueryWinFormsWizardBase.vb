' Once the base wizard's work has run, a non-empty query key means a record exists, so the ad hoc
' analysis table's form is refreshed if open and its master form then shows that record.
Imports MiraRex.ApplicationCreator.Wizards

Public MustInherit Class AdHocAnalysisQueryWinFormsWizardBase

    Inherits AdHocAnalysisQueryWizardBase

    Protected Sub New(ParamArray firstStepCreators As WizardStepCreator())

        MyBase.New(firstStepCreators)

    End Sub

    Protected Overrides Sub DoWork()

        MyBase.DoWork()

        ' Outside unit tests only; with an empty key, no forms are touched.
        If QueryPrimaryKey <> Guid.Empty AndAlso UnitTestTransaction Is Nothing Then

            ApplicationCompleter.DefaultApplicationCompleter.RefreshDatabaseFormIfOpen(DefaultObjects.ApplicationDescription.Database.AdHocAnalysisTable)

            ApplicationCompleter.DefaultApplicationCompleter.ShowDatabaseForm(CType(DefaultObjects.ApplicationDescription.Database.AdHocAnalysisTable, Table).MasterForm, QueryPrimaryKey)

        End If

    End Sub

End Class
