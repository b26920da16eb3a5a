' Defines a named template identifier and its collection, which is unique by a string property and
' passes the checkChanges flag to its base.
Namespace FieldTypes

  Public Class TemplateIdentifier
    Inherits NamedObject

    Public Sub New(ByVal name As String)
      MyBase.New(name)
    End Sub
  End Class

  Public Class TemplateIdentifierCollection
    Inherits Utilities.Collections.UniquePropertyItemsCollection(Of String, TemplateIdentifier)

    Public Sub New(ByVal checkChanges As Boolean)
      MyBase.New(checkChanges)
    End Sub
  End Class
End Namespace
