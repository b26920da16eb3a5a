' Keyed collection of graph wizard step commands, passing checkChanges to its base collection
' unchanged.
Imports System
Imports MiraRex.Utilities.Collections

Namespace Wizards
    Public Class GraphWizardStepCommandCollection
        Inherits UniquePropertyItemsCollection(Of String, IGraphWizardStepCommand)

        Public Sub New(ByVal checkChanges As Boolean)
            MyBase.New(checkChanges)
        End Sub

    End Class
End Namespace
