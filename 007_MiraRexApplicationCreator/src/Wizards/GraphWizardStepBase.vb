' Serves as the abstract base for wizard steps that show a graph. It holds the current graph, a
' command collection, legend entries and a default command, and raises events when these change or
' when a node is interacted with. Outside code reports clicks, double clicks and hovers on nodes
' through the public Notify methods, which forward to the protected On methods that raise the
' matching events. Setting Graph or DefaultGraphCommand raises its change event so listeners can
' refresh.
Imports MiraRex.Utilities
Imports Microsoft.Msagl.Drawing

Namespace Wizards
    Public MustInherit Class GraphWizardStepBase
        Inherits WizardStepBase

        ''' <summary>
        ''' Raised by the Graph setter on every assignment, including when the same instance or
        ''' Nothing is assigned again.
        ''' </summary>
        Public Event GraphChanged As EventHandler
        Protected Sub OnGraphChanged()
            RaiseEvent GraphChanged(Me, EventArgs.Empty)
        End Sub

        Public Event NodeClicked As EventHandler(Of GraphWizardStepNodeEventArgs)
        Protected Sub OnNodeClicked(ByVal node As Node)
            RaiseEvent NodeClicked(Me, New GraphWizardStepNodeEventArgs(node))
        End Sub

        Public Event NodeDoubleClicked As EventHandler(Of GraphWizardStepNodeEventArgs)
        Protected Sub OnNodeDoubleClicked(ByVal node As Node)
            RaiseEvent NodeDoubleClicked(Me, New GraphWizardStepNodeEventArgs(node))
        End Sub

        Public Event NodeHovered As EventHandler(Of GraphWizardStepNodeEventArgs)
        Protected Sub OnNodeHovered(ByVal node As Node)
            RaiseEvent NodeHovered(Me, New GraphWizardStepNodeEventArgs(node))
        End Sub

        ''' <summary>
        ''' No public Notify method exists for this event, so only derived classes raise it, through
        ''' OnNodeFormatChanged.
        ''' </summary>
        Public Event NodeFormatChanged As EventHandler(Of GraphWizardStepMandatoryNodeEventArgs)
        Protected Sub OnNodeFormatChanged(ByVal node As Node)
            RaiseEvent NodeFormatChanged(Me, New GraphWizardStepMandatoryNodeEventArgs(node))
        End Sub

        Public Event DefaultGraphCommandChanged As EventHandler
        Protected Sub OnDefaultGraphCommandChanged()
            RaiseEvent DefaultGraphCommandChanged(Me, EventArgs.Empty)
        End Sub

        Protected Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

        Private myGraph As Microsoft.Msagl.Drawing.Graph
        Public Property Graph() As Microsoft.Msagl.Drawing.Graph
            Get
                Return myGraph
            End Get
            Set(ByVal value As Microsoft.Msagl.Drawing.Graph)
                myGraph = value
                OnGraphChanged()
            End Set
        End Property

        ''' <summary>
        ''' Both collections are created once per instance; callers can change their contents but
        ''' cannot replace them.
        ''' </summary>
        Public ReadOnly Property GraphCommands() As New GraphWizardStepCommandCollection(False)

        Public ReadOnly Property LegendEntries() As New GraphWizardStepLegendEntryCollection()

        Private myDefaultGraphCommand As IGraphWizardStepCommand
        Public Property DefaultGraphCommand() As IGraphWizardStepCommand
            Get
                Return myDefaultGraphCommand
            End Get
            Set(ByVal value As IGraphWizardStepCommand)
                ' Compares by reference, so assigning the instance already held, or Nothing when
                ' none is set, raises no event.
                If Not (value Is myDefaultGraphCommand) Then
                    myDefaultGraphCommand = value
                    OnDefaultGraphCommandChanged()
                End If
            End Set
        End Property

        Public Sub NotifyNodeClicked(ByVal node As Node)
            OnNodeClicked(node)
        End Sub

        Public Sub NotifyNodeDoubleClicked(ByVal node As Node)
            OnNodeDoubleClicked(node)
        End Sub

        Public Sub NotifyNodeHovered(ByVal node As Node)
            OnNodeHovered(node)
        End Sub

    End Class

End Namespace
