Namespace FieldTypes

  ''' <exclude />
  Public Class ReportParameterDescriptionField

    Inherits StringField


    ' Creates a new instance of the ReportParameterDescriptionField class, giving the
    ' field a default name and friendly name.

    Public Sub New()
      ' Nullable, with a length of 1 to 1000 characters.
      MyBase.New("ReportParameterDescription", True, 1, 1000)
    End Sub


    ' Initializes a new instance of the ReportParameterDescriptionField class with the given
    ' name and default friendly name.

    Public Sub New(ByVal name As String)
      MyBase.New(name, True, 1, 1000)
    End Sub

    ' Gets the field's preferred user interface, which is always hidden.
    ' Setting it is not supported.

    Public Overrides Property UserInterface() As Field.UserInterfaceOption
      Get
        ' The getter always returns Hidden and the setter always throws, so the field can never be
        ' made visible.
        Return Field.UserInterfaceOption.Hidden
      End Get
      Set(ByVal value As Field.UserInterfaceOption)
        Throw New InvalidOperationException("ReportParameterDescriptionField.UserInterface cannot be set.")
      End Set
    End Property

  End Class

End Namespace
