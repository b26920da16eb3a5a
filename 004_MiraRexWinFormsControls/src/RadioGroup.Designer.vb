Partial Public Class RadioGroup
  Inherits Windows.Forms.GroupBox


  Private components As System.ComponentModel.IContainer


  <Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
    components = New ComponentModel.Container
  End Sub


  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso components IsNot Nothing Then components.Dispose()
    MyBase.Dispose(disposing)
  End Sub


End Class
