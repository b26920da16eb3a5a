' Multi-value field whose elements are entries of a given EnumerationField.
Namespace FieldTypes
Public Class MultiEnumerationValueField
  Inherits MultiValueField

  Public Sub New(ByVal name As String,
                 ByVal isNullable As Boolean,
                 ByVal template As EnumerationField)
    MyBase.New(name, isNullable, template)
  End Sub

  Public Sub New(ByVal name As String,
                 ByVal isNullable As Boolean,
                 ByVal template As EnumerationField,
                 ByVal minElements As Integer,
                 ByVal maxElements As Integer)
    MyBase.New(name, isNullable, template, minElements, maxElements)

    ' Neither element bound may exceed the number of entries. The base constructor has already
    ' checked the template and that min is not greater than max. The three-argument constructor
    ' skips this check and keeps an unlimited maximum.
    If minElements > template.Entries.Count Then
      Throw New ArgumentOutOfRangeException("minElements cannot be greater than the number of entries in the EnumerationField.")
    End If

    If maxElements > template.Entries.Count Then
      Throw New ArgumentOutOfRangeException("maxElements cannot be greater than the number of entries in the EnumerationField.")
    End If
  End Sub

End Class
End Namespace
