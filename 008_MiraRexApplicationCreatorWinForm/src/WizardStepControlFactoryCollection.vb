Imports MiraRex.Utilities.Collections
Imports MiraRex.ApplicationCreator.Wizards

''' <summary>
''' Holds a collection of <see cref="WizardStepControlFactoryBase"/> instances which are responsible for creating
''' certain <see cref="IWizardStepControl"/> controls for a <see cref="WizardStepBase"/> representation.
''' </summary>
Public Class WizardStepControlFactoryCollection

    Inherits UniqueReferenceItemsCollection(Of WizardStepControlFactoryBase)

#Region " Construction "

    ''' <summary>
    ''' Registers all standard factories. Some applications may create custom factory classes which are
    ''' able to create custom wizard steps.
    ''' </summary>
    Public Sub RegisterStandardFactories()
        ' Order here sets priority, since CreateControl tries entries added later first.
        Me.Add(New WizardStepControlFactory(Of FieldValuePairWizardStep, FieldValuePairWizardStepControl))
        Me.Add(New WizardStepControlFactory(Of CheckableStringCollectionWizardStep, CheckableStringCollectionWizardStepControl))
        Me.Add(New WizardStepControlFactory(Of CheckableStringTreeWizardStep, CheckableStringTreeWizardStepControl))
        Me.Add(New WizardStepControlFactory(Of AddRemoveValuesWizardStep, AddRemoveValuesWizardStepControl))
        Me.Add(New WizardStepControlFactory(Of AddRemoveLargeReferenceValuesWizardStep, AddRemoveLargeReferenceValuesWizardStepControl))
        Me.Add(New WizardStepControlFactory(Of LogWorkWizardStepBase, LogAndFinishWorkWizardStepControl))
        Me.Add(New WizardStepControlFactory(Of CheckableTabularDataCollectionWizardStep, CheckableTabularDataCollectionWizardStepControl))
        Me.Add(New WizardStepControlFactory(Of DataOverviewWizardStep, DataOverviewWizardStepControl))
        Me.Add(New WizardStepControlFactory(Of GraphWizardStepBase, GraphWizardStepControl))
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Creates a new wizard control for the given <see cref="WizardStepBase"/> instance.
    ''' </summary>
    ''' <param name="wizardStep">The <see cref="WizardStepBase"/> instance to create a new <see cref="IWizardStepControl"/> for.</param>
    ''' <returns>A <see cref="IWizardStepControl"/> instance to represent the step inside the wizard.</returns>
    Public Function CreateControl(wizardStep As WizardStepBase) As Control

        ' Walk from the last registered factory to the first, so a factory added after
        ' RegisterStandardFactories takes precedence over an earlier one that would also
        ' accept the same step.
        For i As Integer = Me.Count - 1 To 0 Step -1

            Dim factory As WizardStepControlFactoryBase = Me(i)
            Dim control As Control = factory.CreateControl(wizardStep)

            ' A factory that returns Nothing declines the step, and the search moves on to the
            ' next older factory.
            If control IsNot Nothing Then
                ' The first control returned ends the search, so a control without
                ' IWizardStepControl raises an error rather than falling through to another
                ' factory.
                If Not TypeOf control Is IWizardStepControl Then
                    Throw New InvalidOperationException("Wizard controls must implement IWizardControl.")
                End If
                Return control
            End If

        Next

        ' Reached when no factory accepts the step, including when the collection is empty.
        Throw New ArgumentException("No control is defined for this wizard step.")

    End Function

#End Region

End Class
