' Offers a choice for one existing row: request an update or a deletion, listing only the
' operations some user may perform on that table. Choosing update hands the row to an
' UpdateInsertStep with the same step manager. Any other choice moves on to the next payload.
' FillRequest adds a delete row request only when delete was chosen.
Imports MiraRex.ApplicationCreator.DataChangeRequests

Namespace Wizards.DataChangeRequestWizardSteps

    Public Class UpdateDeleteChoiceStep
        Inherits FieldValuePairWizardStep
        Implements IDataChangeRequestFiller

#Region "Member Variables"

        Private myStepManager As StepManager
        Private myPayload As RowPayload
        Private myChoiceField As FieldTypes.EnumerationField
        Private myUpdateEntry As FieldTypes.EnumerationField.Entry
        Private myDeleteEntry As FieldTypes.EnumerationField.Entry

#End Region

#Region "Constructor"

        Public Sub New(ByVal stepManager As StepManager, ByVal payload As RowPayload)
            MyBase.New(stepManager.GetUniqueStepName())
            If payload Is Nothing Then Throw New ArgumentNullException("myEntry")
            myStepManager = stepManager
            myPayload = payload
        End Sub

#End Region

#Region "FieldValuePairWizardStep Overrides"

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()
            Me.FriendlyName = myPayload.Table.RowDescription(myPayload.Id)
            Me.Description = "Bitte wählen Sie, was Sie mit dem folgenden Datensatz (" & myPayload.Table.FriendlyName & ") tun möchten:"
            ' The choice field is rebuilt every time the step is initialized, along with its
            ' entries.
            myChoiceField = New FieldTypes.EnumerationField("Choice", False)
            myChoiceField.FriendlyName = "Was möchten Sie mit dem Datensatz tun?"
            CType(MyBase.Parent, DataChangeRequestWizard).ConfigureEnumerationFieldForRadioButtons(myChoiceField)
            ' Each entry is added only if permitted. IntroStep creates this payload only when at
            ' least one of the two is allowed.
            If DataChangeRequestWizard.SomeoneMaySelectAndDo(myPayload.Table, Operations.UpdateFirstTable) Then
                myUpdateEntry = myChoiceField.Entries.Add("Update", "Ich möchte diesen Datensatz ändern.")
            End If
            If DataChangeRequestWizard.SomeoneMaySelectAndDo(myPayload.Table, Operations.DeleteFromFirstTable) Then
                myDeleteEntry = myChoiceField.Entries.Add("Delete", "Ich möchte diesen Datensatz löschen.")
            End If
            MyBase.Data.Add(myChoiceField)
            Me.CanGoForward = True
        End Sub

        Public ReadOnly Property IsUpdateRequest() As Boolean
            Get
                ' -1 is the fallback when no value is selected, and a missing entry always yields
                ' False.
                Return myUpdateEntry IsNot Nothing AndAlso Me.FieldValueTyped(Of Integer)(myChoiceField, -1) = myUpdateEntry.Value
            End Get
        End Property

        Public ReadOnly Property IsDeleteRequest() As Boolean
            Get
                Return myDeleteEntry IsNot Nothing AndAlso Me.FieldValueTyped(Of Integer)(myChoiceField, -1) = myDeleteEntry.Value
            End Get
        End Property

        Public Overrides Function GetNextStep() As WizardStepBase
            ' A delete choice, or no choice at all, moves on to the next payload.
            If IsUpdateRequest Then
                ' Passes the same manager on, so the sequence continues from this payload's index
                ' after the update step.
                Return New UpdateInsertStep(myStepManager, myPayload)
            Else
                Return myStepManager.CreateNextStep()
            End If
        End Function

#End Region

#Region "IDataChangeRequestFiller Implementation"

        Public Sub FillRequest(ByVal request As DataChangeRequestInfo) Implements IDataChangeRequestFiller.FillRequest
            ' Only the deletion is recorded here; an update choice adds nothing in this method.
            If IsDeleteRequest Then
                request.RowRequests.Add(New RowRequest(myPayload.Table.Name, myPayload.Id, TableRequest.Delete))
            End If
        End Sub

#End Region

    End Class

End Namespace
