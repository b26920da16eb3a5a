' String field of 1 to 1000 characters that is always nullable and whose user interface is fixed
' to hidden.
Imports System

Namespace FieldTypes
Public Class ReportParameterDescriptionField
  Inherits StringField

  Public Sub New()
    MyBase.New("ReportParameterDescription", True, 1, 1000)
  End Sub

  Public Sub New(ByVal name As String)
    MyBase.New(name, True, 1, 1000)
  End Sub


  Public Overrides Property UserInterface As UserInterfaceOption
    Get
      Return UserInterfaceOption.Hidden
    End Get
    Set(ByVal value As UserInterfaceOption)
      ' Any code that assigns UserInterface on this field fails at runtime.
      Throw New InvalidOperationException("ReportParameterDescriptionField.UserInterface cannot be set.")
    End Set
  End Property

End Class
End Namespace
