' Emits the SQL that creates one field's check constraint by passing the stored field to the
' base's GetCreateCheckScript; the result is an empty string when the field yields no check
' condition.
Namespace UpdateActions
  Friend Class AddFieldCheckConstraint

    Inherits CheckConstraintChangingActionBase

#Region "Fields"

    Private myField As Field

#End Region 'Fields

#Region "Constructors"

    Friend Sub New(ByVal field As Field)
      MyBase.New(field.Parent.Parent.Parent)
      myField = field
    End Sub

#End Region 'Constructors

#Region "Methods"

    Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String
      Return GetCreateCheckScript(myField)
    End Function

#End Region 'Methods

  End Class
End Namespace
