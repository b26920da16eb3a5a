' Carries one row of a table for the change wizard, either an existing row or a planned insert.
' The payload chooses the step that handles it.
Namespace Wizards.DataChangeRequestWizardSteps

    Public Class RowPayload
        Inherits TablePayloadBase

        Private myIsNewRow As Boolean
        Private myId As Guid

        Public Sub New(ByVal table As Table, ByVal id As Guid, ByVal text As String, ByVal isNewRow As Boolean, ByVal detailReference As FieldTypes.ReferenceField, ByVal detailValue As Guid)
            MyBase.New(table, detailReference, detailValue)
            If table Is Nothing Then Throw New ArgumentNullException("table")
            ' The id must be non-empty even for a new row, so callers create a key for it in
            ' advance.
            If id = Guid.Empty Then Throw New ArgumentNullException("tag")
            If String.IsNullOrEmpty(text) Then Throw New ArgumentNullException("text")
            If detailReference Is Nothing Xor detailValue = Guid.Empty Then Throw New ArgumentException("detailReference and detailValue must both be given or both be empty.")
            myId = id
            myIsNewRow = isNewRow
            Me.Text = text
        End Sub

        Public ReadOnly Property IsNewRow() As Boolean
            Get
                Return myIsNewRow
            End Get
        End Property

        Public ReadOnly Property Id() As Guid
            Get
                Return myId
            End Get
        End Property

        Public Overrides Function CreateWizardStep(ByVal manager As StepManager) As WizardStepBase
            ' New rows go straight to data entry. Existing rows first ask whether to update or
            ' delete.
            If Me.IsNewRow Then
                Return New UpdateInsertStep(manager, Me)
            Else
                Return New UpdateDeleteChoiceStep(manager, Me)
            End If
        End Function

    End Class

End Namespace
