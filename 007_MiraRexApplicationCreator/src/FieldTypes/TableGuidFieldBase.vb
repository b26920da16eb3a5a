Imports MiraRex.ApplicationCreator.FieldTypes

Namespace FieldTypes

  ''' <summary>
  ''' Base class for table fields of type <see cref="GuidField"/>.
  ''' </summary>
  Public MustInherit Class TableGuidFieldBase
    Inherits GuidField

    ''' <summary>
    ''' The constructor is protected, so only derived table field classes can create instances.
    ''' </summary>
    Protected Sub New(ByVal name As String, ByVal isNullable As Boolean)
      MyBase.New(name, isNullable)
    End Sub

    ''' <summary>
    ''' The table whose rows this field identifies.
    ''' </summary>
    Public MustOverride ReadOnly Property ReferencedTable() As Table

  End Class

End Namespace
