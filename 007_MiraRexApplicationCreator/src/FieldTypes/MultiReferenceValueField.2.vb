' Multi-value field whose elements are references to rows of one target table. Each element is
' validated and displayed through a OneToMany ReferenceField built for that table.
Imports System

Namespace FieldTypes

  Public Class MultiReferenceValueField
    Inherits MultiValueField

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal targetTable As Table)
      MyBase.New(name, isNullable, New ReferenceField(targetTable, False, ReferenceField.ReferenceType.OneToMany, False))
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal targetTable As Table, ByVal minElements As Integer, ByVal maxElements As Integer)
      MyBase.New(name, isNullable, New ReferenceField(targetTable, False, ReferenceField.ReferenceType.OneToMany, False), minElements, maxElements)
    End Sub

    ' Eine Schablone, anhand der einzelne Werte überprüft, gespeichert und angezeigt
    ' werden.

    Public ReadOnly Property TemplateReference As ReferenceField
      Get
        ' The cast holds because both constructors pass a ReferenceField as the template.
        Return DirectCast(MyBase.Template, ReferenceField)
      End Get
    End Property

  End Class

End Namespace
