Option Infer On 
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace Wizards.DataChangeRequestWizardSteps
    ' <summary>
    ' Represents a pair of a Text and a Boolean value, with a ReferenceField as metadata.
    ' </summary>
    Public Class CheckableReferenceTextBooleanPair
        Inherits TaggedTextBooleanPair(Of ReferenceField)

        Public Sub New(ByVal reference As ReferenceField)
            MyBase.New(reference, DataChangeRequestWizard.GetReferenceText(reference))
        End Sub

    End Class

    ' <summary>
    ' Provides a WizardStep that enables the user to choose additional insertion of a child row for
    ' all or some of a given list of possible references.
    ' </summary>
    Partial Public Class ChooseChildInsertReferencesStep
        Inherits CheckableStringCollectionWizardStep

        ' <summary>
        ' Creates a new Instance.
        ' </summary>
        ' <param name="stepManager">Mandatory field: Specifies the StepManager to be used as a source of Wizard Steps.
        ' </param>
        ' <param name="parentTable">Mandatory field: Specifies the Table of the parent row's insertion.</param>
        ' <param name="parentId">Mandatory field: Specifies the Primary Key of the row in the parent table.</param>
        ' <param name="potentialReferences">Mandatory field. Specifies the already selected (for the anchestor row)
        ' references to consider.</param>
        ' <remarks>An ArgumentNullException is thrown if parentTable is Nothing or parentId is empty.</remarks>
        ' <remarks>An ArgumentNullException is thrown if potentialReferences is Nothing or an empty enumerable.
        Public Sub New(ByVal stepManager As StepManager, ByVal parentTable As Table, ByVal parentId As Guid, ByVal potentialReferences As IEnumerable(Of ReferenceField))
            ' Each instance gets a unique name from the manager, so several of these steps can
            ' exist in one wizard.
            MyBase.New(stepManager.GetUniqueStepName())
            If parentTable Is Nothing Then
                Throw New ArgumentNullException("parentTable")
            End If
            ' An empty key is reported as ArgumentNullException, as documented.
            If parentId = Guid.Empty Then
                Throw New ArgumentNullException("parentId")
            End If
            ' Count enumerates the sequence here, and InitializeStep enumerates it again. The
            ' sequence must yield the same references both times.
            If potentialReferences Is Nothing OrElse potentialReferences.Count = 0 Then
                Throw New ArgumentNullException("potentialReferences")
            End If

            myStepManager = stepManager
            myParentTable = parentTable
            myParentId = parentId
            myPotentialReferences = potentialReferences
        End Sub

        ' <summary>
        ' Initializes this Wizard step.
        ' </summary>
        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()
            Me.FriendlyName = myParentTable.FriendlyName & " - Weitere Neuanlagen"
            Me.Description = "Bitte wählen Sie die Dateien, für die für den neu angelegten " & myParentTable.FriendlyName & "-Datensatz weitere untergeordnete Datensätze neu angelegt werden sollen:"
            For Each reference In myPotentialReferences
                Me.Data.Add(New CheckableReferenceTextBooleanPair(reference))
            Next
            Me.CanGoForward = True
        End Sub

        ' <summary>
        ' Returns the next Wizard step.
        ' </summary>
        ' <returns>Returns the next Wizard step, considering all the References for the given parent
        ' selected by the user.</returns>
        Public Overrides Function GetNextStep() As WizardStepBase
            Dim newRows As New List(Of TablePayloadBase)

            ' Each checked reference becomes a new child row linked to the newly inserted parent.
            ' Standard membership tables get their own payload type.
            For Each checkedEntry In Me.GetCheckedEntries().Cast(Of CheckableReferenceTextBooleanPair)()
                If IntroStep.IsStandardMembershipTable(checkedEntry.Tag.Parent) Then
                    newRows.Add(New MembershipTablePayload(checkedEntry.Tag, myParentId))
                Else
                    ' Every child gets a fresh key. The reference and myParentId tie it to the
                    ' parent row.
                    newRows.Add(New RowPayload(checkedEntry.Tag.Parent, Guid.NewGuid(), checkedEntry.Text, True, checkedEntry.Tag, myParentId))
                End If
            Next
            If newRows.Count > 0 Then
                ' Only the first payload creates its step now. The new StepManager holds the
                ' remaining rows, and the lambda returns to the outer manager's next step once
                ' they are done.
                Return newRows(0).CreateWizardStep(New StepManager(Me.Parent, newRows.ToArray, Function() myStepManager.CreateNextStep()))
            Else
                ' If nothing was checked, the wizard continues directly with the outer manager.
                Return myStepManager.CreateNextStep()
            End If
        End Function

    End Class

End Namespace
