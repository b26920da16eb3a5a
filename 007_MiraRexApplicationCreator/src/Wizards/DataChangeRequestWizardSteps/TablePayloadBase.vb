Namespace Wizards.DataChangeRequestWizardSteps

    ''' <summary>
    ''' Base for checkable tree entries. Holds the table and the reference and value through which
    ''' the entry was reached.
    ''' </summary>
    Public MustInherit Class TablePayloadBase
        Inherits TextBooleanPair

        Private myTable As Table
        Private myDetailValue As Guid

        ''' <summary>
        ''' If the same table is visited more than once, and depending on the table not only one choice was selected, it can matter through which path we reach this table so we know which data to show to the user. For example, we might offer to update the user-related data of one user and the group data of a (different) other user.
        ''' </summary>
        Private myDetailReference As FieldTypes.ReferenceField

#Region "Constructor"

        Protected Sub New(ByVal table As Table, ByVal detailReference As FieldTypes.ReferenceField, ByVal detailValue As Guid)
            If table Is Nothing Then Throw New ArgumentNullException("table")
            ' Both must be given or both absent. A top-level entry uses Nothing and Guid.Empty. A
            ' detail entry passes the reference field and the parent row's key.
            If detailReference Is Nothing Xor detailValue = Guid.Empty Then Throw New ArgumentException("detailReference must be filled exactly when detailValue is given.")

            myTable = table
            myDetailReference = detailReference
            myDetailValue = detailValue
        End Sub

#End Region

        Public ReadOnly Property Table() As Table
            Get
                Return myTable
            End Get
        End Property

        Public ReadOnly Property DetailReference() As FieldTypes.ReferenceField
            Get
                Return myDetailReference
            End Get
        End Property

        Public ReadOnly Property DetailValue() As Guid
            Get
                Return myDetailValue
            End Get
        End Property

        ''' <summary>
        ''' Top-level entries show the table name. Entries reached through a reference use the
        ''' wizard's text for that reference.
        ''' </summary>
        Public Function GetReferenceText() As String
            If myDetailReference Is Nothing Then
                Return myTable.FriendlyName
            Else
                Return DataChangeRequestWizard.GetReferenceText(myDetailReference)
            End If
        End Function

#Region "Abstract Methods"

        ''' <summary>
        ''' Each payload type decides which step handles it and passes the manager on, so the chain
        ''' continues.
        ''' </summary>
        Public MustOverride Function CreateWizardStep(ByVal manager As StepManager) As WizardStepBase

#End Region

    End Class

End Namespace
