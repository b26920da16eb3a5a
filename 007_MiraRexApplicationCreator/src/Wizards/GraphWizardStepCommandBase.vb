' Base for graph wizard step commands. It keeps a name through NamedObject, an enabled flag and an
' optional legend fill color, and leaves Execute to subclasses. EnabledChanged is raised only when
' the flag actually changes, so listeners can refresh the command's state.
Imports System
Imports Microsoft.Msagl.Drawing
Imports MiraRex.ApplicationCreator.GraphDataProviders

Namespace Wizards
    Public MustInherit Class GraphWizardStepCommandBase
        Inherits NamedObject
        Implements IGraphWizardStepCommand

        Private myEnabled As Boolean

        Public MustOverride Sub Execute(ByVal args As GraphWizardStepCommandExecutionArgs) Implements IGraphWizardStepCommand.Execute

        Public Property Enabled As Boolean Implements IGraphWizardStepCommand.Enabled
            Get
                Return myEnabled
            End Get
            Set(value As Boolean)
                ' Setting the current value again raises no event.
                If value <> myEnabled Then
                    myEnabled = value
                    OnEnabledChanged()
                End If
            End Set
        End Property

        Public Property LegendFillColor As Color? Implements IGraphWizardStepCommand.LegendFillColor

        Public Event EnabledChanged As EventHandler Implements IGraphWizardStepCommand.EnabledChanged

        Protected Sub OnEnabledChanged()
            RaiseEvent EnabledChanged(Me, EventArgs.Empty)
        End Sub

        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

    End Class
End Namespace
