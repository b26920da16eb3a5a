' Base for non-integer numeric fields; its constructor sets the default format string to N2.
Namespace FieldTypes

  Public MustInherit Class NonIntegerField
    Inherits NumericField

    Protected Sub New(ByVal name As String, ByVal isNullable As Boolean)
      MyBase.New(name, isNullable)
      FormatString = "N2"
    End Sub

  End Class

End Namespace
