' Enumeration field named and labelled Geschlecht by default, preloaded with the male entry at
' value 0 and the female entry at value 1, with no default set.
Namespace FieldTypes
  Partial Public Class GenderField
    Inherits EnumerationField


    ''' <summary>
    ''' Adding male before female fixes their stored values at 0 and 1.
    ''' </summary>
    Private Sub NewInternal()
      Me.AddItem(GenderField.DefaultMaleEntryName, GenderField.DefaultMaleEntryFriendlyName)
      Me.AddItem(GenderField.DefaultFemaleEntryName, GenderField.DefaultFemaleEntryFriendlyName)
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
      MyBase.New(name, isNullable)

      Me.FriendlyName = "Geschlecht"
      NewInternal()
    End Sub

    Public Sub New(ByVal isNullable As Boolean)
      MyBase.New("Geschlecht", isNullable)

      Me.FriendlyName = "Geschlecht"
      NewInternal()
    End Sub

    Public Sub New()
      MyBase.New("Geschlecht", False)

      Me.FriendlyName = "Geschlecht"
      NewInternal()
    End Sub
  End Class
End Namespace
