' Wraps a row merge in a wizard. The wizard starts at the intro step, which is given the table and
' the key of the source row. The merge itself runs inside the merge steps, so DoWork does nothing
' at the end, and the target key is read back from the intro step.
Imports MiraRex.ApplicationCreator.DataAccessorTypes
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.TableTypes

Public Class RowMergerWizard
    Inherits Wizards.WizardBase
    Implements IUnitTestTransacted

    Sub New(ByVal table As Table, ByVal sourcePrimaryKey As Guid)
        MyBase.New(New RowMergerWizardSteps.IntroStep(table, sourcePrimaryKey))
    End Sub

    Public Overrides ReadOnly Property Title() As String
        Get
            Return "Datensatz zusammenführen"
        End Get
    End Property

    Protected Overrides Sub DoWork()
    End Sub

    ReadOnly Property TargetPrimaryKey() As Guid
        Get
            Return GetFirstStep(Of RowMergerWizardSteps.IntroStep).TargetPrimaryKey
        End Get
    End Property

    Property UnitTestTransaction() As IDbTransaction Implements IUnitTestTransacted.UnitTestTransaction

End Class
