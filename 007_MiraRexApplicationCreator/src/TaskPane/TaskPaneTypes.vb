Namespace TaskPane

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' A delegate to start a <see cref="ApplicationCreator.Wizards.WizardBase"/>.
  ''' </summary>
  ''' -----------------------------------------------------------------------------
  ''' <seelso cref="ApplicationCreator.Wizards.WizardBase"/>
  Public Delegate Function WizardCreator() As Wizards.WizardBase

End Namespace
