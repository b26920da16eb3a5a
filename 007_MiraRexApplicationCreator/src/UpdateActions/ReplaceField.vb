' Replaces a field with a new, unattached field placed where the old one sits. Data and index
' membership are moved across before the old field is removed.
Imports MiraRex.Utilities.Collections

Namespace UpdateActions
  ''' <summary>
  ''' Replaces a field by a new one.
  ''' </summary>
  Public Class ReplaceField
    Inherits RecursiveUpdateActionBase

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    Public Sub New(ByVal oldField As Field, ByVal newField As Field)
      MyBase.New(oldField.Parent.Parent.Parent)

      If newField Is Nothing Then Throw New ArgumentNullException("newField")
      If newField.Parent IsNot Nothing Then Throw New ArgumentException("newField must not yet be attached to a table.", "newField")

      ' An old field with the same name is renamed aside first, so both fields can exist side by
      ' side while data is copied.
      If oldField.Name = newField.Name Then
        SubActions.Add(New RenameField(oldField, oldField.Name & "TemporarilyRenamed"))
      End If

      '
      ' Replace within database
      '
      Dim newWasNullable As Boolean = newField.IsNullable

      ' The new field is added as nullable so it can be created before it is filled. Its intended
      ' nullability is restored after the copy.
      newField.IsNullable = True

      SubActions.Add(New AddField(oldField, newField))
      SubActions.Add(New CopyFieldData(oldField, newField))
      If Not newWasNullable Then
        SubActions.Add(New ChangeFieldNullability(newField, False))
      End If
      SubActions.Add(New ReplaceFieldInIndexes(oldField, newField))

      SubActions.DetermineUpdateStatements()

      SubActions.Add(New RemoveField(oldField))
    End Sub

  End Class

End Namespace
