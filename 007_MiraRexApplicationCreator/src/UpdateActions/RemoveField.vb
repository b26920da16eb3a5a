' Removes a column from both the model and the database. The constructor refuses primary key,
' timestamp and system fields, and any field listed in an index other than the one Indexes.Find
' returns for it. It then queues sub-actions for the default, that index and a reference field's
' detail view, and takes the field out of the table. The SQL runs those sub-action scripts first,
' then drops the reference and check constraints, and drops the column last, since SQL Server will
' not drop a column still bound by such objects.
Imports MiraRex.ApplicationCreator.SqlServer
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace UpdateActions
  Public Class RemoveField

    Inherits RecursiveUpdateActionBase

#Region "Fields"

    Private myField As Field
    Private myTable As Table

#End Region 'Fields

#Region "Constructors"

    Public Sub New(ByVal field As Field)
      MyBase.New(field.Parent.Parent.Parent)

      If field Is field.Parent.PrimaryKeyField Then
        Throw New InvalidOperationException(String.Format( _
          "Cannot remove field {0}.{1} because it is the table's {2}.", _
          field.Parent.Name, field.Name, "PrimaryKeyField"))
      End If

      If field Is field.Parent.TimeStampedField Then
        Throw New InvalidOperationException(String.Format( _
          "Cannot remove field {0}.{1} because it is the table's {2}.", _
          field.Parent.Name, field.Name, "TimeStampedField"))
      End If

      If field.IsSystemField Then
        Throw New InvalidOperationException(String.Format( _
          "Cannot remove field {0}.{1} because it is a {2}.", _
          field.Parent.Name, field.Name, "SystemField"))
      End If

      ' The index Find returns for this field is not an obstacle; it is dropped later through a
      ' RemoveIndex sub-action.
      Dim fieldIndex As Index = field.Parent.Indexes.Find(field)
      ' Throws if any other index of the table still lists the field.
      For Each item As Index In field.Parent.Indexes
        If item IsNot fieldIndex AndAlso item.Contains(field) Then
          Throw New InvalidOperationException(String.Format( _
            "Cannot remove field {0}.{1} because it is used in an index.", _
            field.Parent.Name, field.Name))
        End If
      Next

      ' Clearing the row sequence setting is a model change, and it happens after the index
      ' checks above.
      If field Is field.Parent.RowSequenceField Then
        field.Parent.SetRowSequenceField(Nothing)
      End If

      Dim defaultable As DefaultableField = TryCast(field, DefaultableField)

      If defaultable IsNot Nothing AndAlso defaultable.HasDefault Then
        ' The order in which sub-actions are added sets the script order: default, then the
        ' field's index, then the detail view.
        SubActions.Add(New RemoveDefaultValue(defaultable))
      End If

      If fieldIndex IsNot Nothing Then
        SubActions.Add(New RemoveIndex(fieldIndex))
      End If

      myField = field
      myTable = myField.Parent


      Dim reference As ReferenceField = TryCast(field, ReferenceField)
      If reference IsNot Nothing AndAlso reference.DetailView IsNot Nothing Then
        ' The RemoveView sub-action takes the detail view before RemoveDetailView detaches it from
        ' the reference field.
        SubActions.Add(New RemoveView(reference.DetailView))
        reference.RemoveDetailView()
      End If

      myTable.Fields.Remove(myField)

      ' Views are reset after the field leaves the table so that they no longer include it.
      myTable.ResetViews()

    End Sub

#End Region 'Constructors

#Region "Methods"

    Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String
      ' This condition is used only to test whether the field has a check expression, which tells
      ' whether there is a check constraint to drop.
      Dim parts As New ConditionBuilder()

      Dim scripts As New System.Text.StringBuilder()

      scripts.Append(MyBase.GetSqlServerVersioningUpdateStatements())

      ' Sub-action output already ends in CRLF, so this newline leaves an empty line before the
      ' constraint drops.
      If scripts.Length > 0 Then
        scripts.Append(Environment.NewLine)
      End If

      ' For a reference field, its reference constraint is dropped, with the name derived from the
      ' table and the field.
      If TypeOf myField Is ReferenceField Then
        scripts.Append(String.Format( _
          "ALTER TABLE {0} DROP CONSTRAINT {1};", _
          SqlScriptCreator.GetNativeTableName(myTable), _
          SqlScriptCreator.GetReferenceConstraintName( _
            myTable, DirectCast(myField, ReferenceField))))
        scripts.Append(Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
      End If

      myField.AddSqlServerCheckExpression(parts, _
                                       SqlScriptCreator.GetFieldName(myField, False, True))

      If parts.HasCondition Then

        scripts.Append(String.Format( _
          "ALTER TABLE {0} DROP CONSTRAINT {1};", _
          SqlScriptCreator.GetNativeTableName(myTable), _
          SqlScriptCreator.GetCheckConstraintName(myTable, myField)))
        scripts.Append(Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))

      End If

      ' The column is named by myField.Name as it stands, not through GetFieldName.
      scripts.Append(String.Format( _
        "ALTER TABLE {0} DROP COLUMN {1};", _
      SqlScriptCreator.GetNativeTableName(myTable), myField.Name))

      Return scripts.ToString()

    End Function

#End Region 'Methods

  End Class
End Namespace
