' Describes a membership table reached from one master row. It keeps the reference from the
' membership table to that master and resolves the membership table's reference to the other
' table. Its wizard step is a MembershipTableStep.
Imports MiraRex.ApplicationCreator.TableTypes

Namespace Wizards.DataChangeRequestWizardSteps

    Public Class MembershipTablePayload
        Inherits TablePayloadBase

        Private myOtherReference As FieldTypes.ReferenceField

        Public Sub New(ByVal reference As FieldTypes.ReferenceField, ByVal referenceValue As Guid)
            MyBase.New(reference.Parent, reference, referenceValue)
            ' The reference must sit on a MembershipTable, since ReferenceFieldOfOtherTable below
            ' is only available there.
            If Not TypeOf reference.Parent Is MembershipTable Then Throw New ArgumentException("reference must belong to a MembershipTable", "reference")
            If referenceValue = Guid.Empty Then Throw New ArgumentNullException("referenceValue")
            ' Resolves the membership table's reference field that points to the table other than
            ' the master, given that master table.
            myOtherReference = CType(reference.Parent, MembershipTable).ReferenceFieldOfOtherTable(reference.MasterTable)
            MyBase.Text = reference.Parent.FriendlyName & " neu zuordnen"
        End Sub

        Public ReadOnly Property OtherReference() As FieldTypes.ReferenceField
            Get
                Return myOtherReference
            End Get
        End Property

        Public ReadOnly Property OtherTable() As Table
            Get
                Return myOtherReference.MasterTable
            End Get
        End Property

#Region "TablePayloadBase Overrides"

        Public Overrides Function CreateWizardStep(ByVal manager As StepManager) As WizardStepBase
            Return New MembershipTableStep(manager, Me)
        End Function

#End Region

    End Class

End Namespace
