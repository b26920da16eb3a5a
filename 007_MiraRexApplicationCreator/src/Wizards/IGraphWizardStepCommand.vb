Namespace Wizards

  ''' <summary>
  ''' Contain the execution code for such anlysis/wizard
  ''' </summary>
  Public Interface IGraphWizardStepCommand
    Inherits INamedObject

    ''' <summary>
    ''' Executes the data transfer in such a wizard using the given execution
    ''' arguments buffer.
    ''' </summary>
    ''' <param name="args"></param>
    Sub Execute(ByVal args As GraphWizardStepCommandExecutionArgs)

    Property Enabled As Boolean

    Property LegendFillColor As Microsoft.Msagl.Drawing.Color?

    Event EnabledChanged As EventHandler

  End Interface

End Namespace
