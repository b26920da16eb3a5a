' Event data carrying a graph node. The base type accepts Nothing, while the mandatory variant
' throws when no node is given.
Imports System
Imports Microsoft.Msagl.Drawing

Namespace Wizards
    Public Class GraphWizardStepNodeEventArgs
        Inherits EventArgs

        Public Sub New(ByVal node As Node)
            Me.Node = node
        End Sub

        Public ReadOnly Property Node As Node
    End Class

    Public Class GraphWizardStepMandatoryNodeEventArgs
        Inherits GraphWizardStepNodeEventArgs

        Public Sub New(ByVal node As Node)
            MyBase.New(node)
            If node Is Nothing Then Throw New ArgumentNullException("node")
        End Sub
    End Class
End Namespace
