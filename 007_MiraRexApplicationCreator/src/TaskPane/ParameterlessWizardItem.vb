Imports System.Runtime.CompilerServices

Namespace TaskPane

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Creates a wizard item in a task panel that shows a wizard that requires no parent wizard.
  ''' </summary>
  ''' <typeparam name="T">The type of the wizard to be started upon choosing this item.</typeparam>
  ''' -----------------------------------------------------------------------------
  Public Class ParameterlessWizardItem(Of T As {New, MiraRex.ApplicationCreator.Wizards.WizardBase})
    Inherits WizardItem

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Creates a <see cref="ParameterlessWizardItem(Of T)"/> based upon the specified parameters.
    ''' </summary>
    ''' <param name="name">The display name of the wizard item.</param>
    ''' <param name="description">The description text of the wizard item.</param>
    ''' -----------------------------------------------------------------------------
    Public Sub New(ByVal name As String, ByVal description As String)
      ' The lambda defers construction, so every invocation of the creator builds a new T rather
      ' than reusing one built here. The New constraint is what makes New T legal.
      MyBase.New(name, description, Function() New T)
    End Sub

  End Class

End Namespace
