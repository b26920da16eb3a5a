Imports MiraRex.WinForms.Controls
Imports MiraRex.ApplicationCreator

Partial Public Class RelationsControl

  Inherits BaseControl

  ''' <summary>
  ''' MyBase.New runs first, so the base control is set up before InitializeComponent adds the
  ''' designer-created controls.
  ''' </summary>
  Public Sub New()

    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

  End Sub

End Class
