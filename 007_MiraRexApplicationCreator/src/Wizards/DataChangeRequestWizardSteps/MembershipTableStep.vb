' Lets the user set which rows of another table are linked to one master row through a membership
' table. Every row of the other table appears as a checkbox, pre-checked if a membership row
' already links it. FillRequest compares the final checks with that starting state. It emits an
' insert for each newly checked row and a delete for each row that was unchecked.
Imports MiraRex.ApplicationCreator.AdHocAnalysis
Imports MiraRex.ApplicationCreator.DataChangeRequests

Namespace Wizards.DataChangeRequestWizardSteps

    ''' <summary>
    ''' Represents a step for a 'membership' table where a tables wants to assign rows from another table to some row in the first table.
    ''' </summary>
    Public Class MembershipTableStep
        Inherits CheckableStringCollectionWizardStep
        Implements IDataChangeRequestFiller

#Region "Member Variables"

        Private myStepManager As StepManager
        Private myPayload As MembershipTablePayload
        ''' <summary>
        ''' Other-table keys that were linked when the step was initialized. FillRequest compares
        ''' the final checks against this set.
        ''' </summary>
        Private myOriginalCheckedEntries As New ObjectSet(Of Guid)
        ''' <summary>
        ''' Maps each linked other-table key to the key of its membership row, which is needed to
        ''' delete that row.
        ''' </summary>
        Private myMembershipTablePrimaryKeysByMasterKey As New Dictionary(Of Guid, Guid)

#End Region

#Region "Constructor"

        Public Sub New(ByVal stepManager As StepManager, ByVal payload As MembershipTablePayload)
            MyBase.New(stepManager.GetUniqueStepName())
            If payload Is Nothing Then Throw New ArgumentNullException("payload")

            myStepManager = stepManager
            myPayload = payload
        End Sub

#End Region

#Region "CheckableStringCollectionWizardStep Overrides"

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()
            MyBase.FriendlyName = myPayload.Text
            MyBase.Description = "Bitte ordnen Sie '" & myPayload.OtherTable.FriendlyName & "'-Einträge zu für:" & myPayload.DetailReference.MasterTable.FriendlyName & ":" & Environment.NewLine & Environment.NewLine & myPayload.DetailReference.MasterTable.RowDescription(myPayload.DetailValue)
            Dim accessor As New DataAccessor(myPayload.OtherTable)

            ' If the other table has no rows, the membership query is skipped and the list stays
            ' empty.
            If accessor.LoadData() > 0 Then
                Dim qd As New QueryDefinition(myPayload.Table, False)
                Dim ais As FieldInfoCollection = qd.Root.FieldInfos
                ais.Add("ID").DisplayValue = True
                ' Filters on the master row without displaying that column. The reader therefore
                ' holds only ID at index 0 and the other-table key at index 1.
                ais.Add(myPayload.DetailReference).Conditions.Add(New EqualsCondition(myPayload.DetailValue))
                ais.Add(myPayload.OtherReference).DisplayValue = True
                ais = Nothing

                Using reader As IDataReader = qd.ExecuteReader()
                    While reader.Read()
                        Dim membershipTablePrimaryKey As Guid = reader.GetGuid(0)
                        Dim masterKey As Guid = reader.GetGuid(1)

                        myOriginalCheckedEntries.Include(masterKey)
                        ' Dictionary.Add throws if the same other-table row is linked twice to
                        ' this master row.
                        myMembershipTablePrimaryKeysByMasterKey.Add(masterKey, membershipTablePrimaryKey)
                    End While
                End Using

                For Each row As DataRow In accessor.FirstTable.Rows
                    Dim key As Guid = CType(row("ID"), Guid)
                    MyBase.Data.Add(New PrimaryKeyBooleanPair(key, myPayload.OtherTable.RowDescription(key))).Checked = myOriginalCheckedEntries.Contains(key)
                Next
            End If

            ' Forward is always allowed, because unchecking every entry is itself a valid change.
            MyBase.CanGoForward = True
        End Sub

#End Region

#Region "IDataChangeRequestFiller Implementation"

        Public Sub FillRequest(ByVal request As DataChangeRequestInfo) Implements IDataChangeRequestFiller.FillRequest
            ' Example: originally A and B are linked; the user leaves B and C checked. C gets an
            ' insert row with two field requests (the master value and C). A gets a delete of its
            ' membership row. B produces nothing.
            For Each pair As PrimaryKeyBooleanPair In MyBase.Data
                Dim originalCheckedState As Boolean = myOriginalCheckedEntries.Contains(pair.Id)

                If pair.Checked AndAlso Not originalCheckedState Then
                    With request.RowRequests.Add(New RowRequest(myPayload.Table.Name, Guid.NewGuid(), TableRequest.Insert)).FieldRequests
                        .Add(New FieldRequest With {.IdentifierName = myPayload.DetailReference.Name, .DataTypeName = myPayload.DetailReference.DataType.FullName, .PreviousValue = DBNull.Value, .Value = myPayload.DetailValue})
                        .Add(New FieldRequest With {.IdentifierName = myPayload.OtherReference.Name, .DataTypeName = myPayload.OtherReference.DataType.FullName, .PreviousValue = DBNull.Value, .Value = pair.Id})
                    End With
                ElseIf originalCheckedState AndAlso Not pair.Checked Then
                    ' This lookup succeeds because the set and the dictionary are filled together
                    ' in InitializeStep.
                    request.RowRequests.Add(New RowRequest(myPayload.Table.Name, myMembershipTablePrimaryKeysByMasterKey(pair.Id), TableRequest.Delete))
                End If
            Next
        End Sub

#End Region

#Region "WizardStepBase Overrides"

        Public Overrides Function GetNextStep() As WizardStepBase
            Return myStepManager.CreateNextStep()
        End Function

#End Region

    End Class

End Namespace
