Namespace Wizards

  ''' <summary>
  ''' A step of the <see cref="ProcedureInvocationDefinitionWizard"/> that chooses the values of one
  ''' procedure parameter; the procedure is invoked once for each value.
  ''' </summary>
  Public Interface IAutoGenerationStep

    ''' <summary>
    ''' Creates the list of values from the step's current input.
    ''' </summary>
    Function CreateValues() As IList(Of Object)

    ''' <summary>
    ''' The parameter whose values the step chooses.
    ''' </summary>
    ReadOnly Property Parameter() As ProcedureParameter

    ''' <summary>
    ''' The values created when the step was last committed.
    ''' </summary>
    ReadOnly Property Values() As IList(Of Object)

  End Interface

End Namespace
