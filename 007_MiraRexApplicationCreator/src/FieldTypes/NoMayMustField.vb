' Enumeration field with the entries Nein, Kann and Muss at values 0, 1 and 2, where Nein is the
' default.
Namespace FieldTypes
  Public Class NoMayMustField
    Inherits EnumerationField

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
      MyBase.New(name, isNullable)

      AddItem("Nein").SetDefault()
      AddItem("Kann")
      AddItem("Muss")
    End Sub
  End Class
End Namespace
