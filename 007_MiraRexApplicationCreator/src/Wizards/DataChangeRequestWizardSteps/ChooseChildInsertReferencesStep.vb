' A wizard step that lists candidate child references as checkboxes for a newly created parent
' row. Each checked reference becomes a payload for creating a child row tied to that parent. The
' payloads run under a nested StepManager whose continuation callback calls the outer manager's
' CreateNextStep.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.Utilities
Imports System.Collections.Generic
Imports System.Linq

Namespace Wizards.DataChangeRequestWizardSteps
    Public Class ChooseChildInsertReferencesStep
        Inherits CheckableStringCollectionWizardStep

#Region "Fields"
        Private myStepManager As StepManager
        Private myParentTable As Table
        Private myParentId As Guid
        Private myPotentialReferences As IEnumerable(Of ReferenceField)
#End Region
#Region "Constructor"
        Public Sub New(ByVal stepManager As StepManager, ByVal parentTable As Table, ByVal parentId As Guid, ByVal potentialReferences As IEnumerable(Of ReferenceField))
            MyBase.New(stepManager.GetUniqueStepName)

            If parentTable Is Nothing Then Throw New ArgumentNullException("parentTable")
            If parentId = Guid.Empty Then Throw New ArgumentNullException("parentId")
            ' Count enumerates the sequence here, and InitializeStep enumerates it again; an empty
            ' sequence is rejected like a missing one.
            If potentialReferences Is Nothing OrElse potentialReferences.Count = 0 Then Throw New ArgumentNullException("potentialReferences")
            myStepManager = stepManager
            myParentTable = parentTable
            myParentId = parentId
            myPotentialReferences = potentialReferences
        End Sub
#End Region
#Region "Overrides"
        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            FriendlyName = myParentTable.FriendlyName & " - Weitere Neuanlagen"
            Description = "Bitte wählen Sie die Dateien, für die für den neu angelegten " & myParentTable.FriendlyName & "-Datensatz weitere untergeordnete Datensätze neu angelegt werden sollen:"

            For Each r As ReferenceField In myPotentialReferences
                Data.Add(New CheckableReferenceTextBooleanPair(r))
            Next

            CanGoForward = True
        End Sub
        Public Overrides Function GetNextStep() As WizardStepBase
            Dim payloads As List(Of TablePayloadBase) = New List(Of TablePayloadBase)
            For Each r As CheckableReferenceTextBooleanPair In GetCheckedEntries()
                ' Standard membership tables get a membership payload. Any other child table gets
                ' a row payload with a fresh key, the checked text and the reference set to the
                ' parent's id.
                If IntroStep.IsStandardMembershipTable(r.Tag.Parent) Then
                    payloads.Add(New MembershipTablePayload(r.Tag, myParentId))
                Else
                    payloads.Add(New RowPayload(r.Tag.Parent, Guid.NewGuid, r.Text, True, r.Tag, myParentId))
                End If
            Next

            ' With nothing checked the step goes straight to the outer manager's next step;
            ' otherwise the first payload's step starts a nested manager holding all payloads.
            If payloads.Count > 0 Then
                Return payloads(0).CreateWizardStep(New StepManager(Parent, payloads.ToArray(), Function() myStepManager.CreateNextStep()))
            Else
                Return myStepManager.CreateNextStep()
            End If
        End Function
#End Region
    End Class
End Namespace
