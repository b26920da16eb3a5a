' Represents the condition that a GUID field of the outer row appears among the values of a GUID
' field selected from another table, optionally through a join chain and a filter Condition from
' JoinableBase. Construction requires both fields to share the same Parent.Parent, and the
' one-argument constructor uses a single field for both roles. GetSqlServerCondition renders
' 'checked IN (SELECT table.field FROM table joins WHERE ...)', and Document writes an indented
' readable form of the same structure.
Imports System.Text
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SqlServer

Namespace RowRestrictionExpressions

  Partial Public Class FieldIsInSetRowRestriction
    Inherits JoinableBase
    Implements IRowRestrictionExpression

    ''' <summary>
    ''' Field of the restricted row whose value is tested; never Nothing after construction.
    ''' </summary>
    Private myCheckedField As GuidField
    ''' <summary>
    ''' Field whose values form the set; its Parent table is the source of the sub-query and the
    ''' start of any join.
    ''' </summary>
    Private mySelectedField As GuidField

    Private Sub SetRequiredProperties(checkedField As GuidField, selectedField As GuidField)
      If checkedField Is Nothing Then
        Throw New ArgumentNullException("checkedField")
      End If

      If selectedField Is Nothing Then
        Throw New ArgumentNullException("selectedField")
      End If

      ' Both fields' Parent.Parent must be the same instance; otherwise an ArgumentException is
      ' thrown and neither field is stored.
      If checkedField.Parent.Parent Is selectedField.Parent.Parent Then
        myCheckedField = checkedField
        mySelectedField = selectedField
      Else
        Throw New ArgumentException("checkedField und selectedField müssen zu Tabellen derselben Datenbank gehören.")
      End If
    End Sub

    Public Sub New(ByVal checkedField As GuidField, ByVal selectedField As GuidField)
      SetRequiredProperties(checkedField, selectedField)
    End Sub

    Public Sub New(ByVal checkedAndSelectedField As GuidField)
      SetRequiredProperties(checkedAndSelectedField, checkedAndSelectedField)
    End Sub

    Public ReadOnly Property CheckedField As Field
      Get
        Return myCheckedField
      End Get
    End Property

    Public ReadOnly Property SelectedField As Field
      Get
        Return mySelectedField
      End Get
    End Property

    Public Overrides Function AddJoin(field As FieldTypes.GuidField) As Join
      Return AddJoin(field, JoinType.InnerJoin)
    End Function

    Public Overrides Function AddJoin(field As FieldTypes.GuidField, joinType As JoinType) As Join
      ' Joins start from the selected field's table because that table is the FROM source of the
      ' sub-query.
      Return AddJoin(New Join(mySelectedField.Parent, Nothing, field.Parent, field, joinType))
    End Function

    Public Overrides Function AddJoin(precedingField As FieldTypes.GuidField, field As FieldTypes.GuidField, joinType As JoinType) As Join
      Return AddJoin(New Join(mySelectedField.Parent, precedingField, field.Parent, field, joinType))
    End Function

    Public Function GetSqlServerCondition(args As GetSqlServerConditionArgs) As String Implements ISqlServerCondition.GetSqlServerCondition
      ' The selected table in the FROM clause always comes from the native table, whatever source
      ' the caller uses for the checked field.
      Dim tableSource As ISqlServerCondition.FieldSource = ISqlServerCondition.FieldSource.NativeTable
      Dim sqlScript As New StringBuilder(
        String.Format(
          "{0} IN (SELECT {1}.{2} FROM {1}",
          SqlScriptCreator.GetFieldSource(myCheckedField, args.FieldSource),
          SqlScriptCreator.GetTableSource(mySelectedField.Parent, tableSource),
          mySelectedField.Name
        )
      )
      Dim restArgs As GetSqlServerConditionArgs

      ' The field source for the joins and the Condition follows the same
      ' FindView-to-visibility-view rule as in ExistsRowRestriction.
      If args.FieldSource = ISqlServerCondition.FieldSource.FindView Then
        restArgs = New GetSqlServerConditionArgs(
          ISqlServerCondition.FieldSource.VisibilityView,
          args.ParameterTable,
          args.FieldSourceForParameterTable
        )
      Else
        restArgs = New GetSqlServerConditionArgs(
          ISqlServerCondition.FieldSource.NativeTable,
          args.ParameterTable,
          args.FieldSourceForParameterTable
        )
      End If

      If NextJoin IsNot Nothing Then
        sqlScript.Append(" "c)
        sqlScript.Append(NextJoin.GetSqlServerCondition(restArgs))
      End If

      If Condition IsNot Nothing Then
        sqlScript.Append(" WHERE ")

        sqlScript.Append(Condition.GetSqlServerCondition(restArgs))
      End If

      sqlScript.Append(")"c)

      Return sqlScript.ToString()
    End Function

    Public Sub Check() Implements IRowRestrictionExpression.Check
    End Sub

    Public Sub Document(documenter As RowRestrictionDocumenter) Implements IRowRestrictionExpression.Document
      documenter.BeginParanthesisBlock("IN")
      documenter.Indent()
      documenter.WriteTableName(myCheckedField.Parent)

      ' Field names are added after the table names only when IsAmbiguousReferenceFieldPair
      ' reports this pair as ambiguous.
      Dim fieldsAmbiguous As Boolean = Join.IsAmbiguousReferenceFieldPair(myCheckedField, mySelectedField)

      If fieldsAmbiguous Then
        documenter.Write(".")
        documenter.WriteFieldName(myCheckedField)
      End If

      documenter.NewLine()
      documenter.WriteSeparatorLine()
      documenter.Indent()

      ' Without joins the selected table is written directly; with joins, DocumentPrecedingTable
      ' writes the chain's starting table instead.
      If NextJoin Is Nothing Then
        documenter.WriteTableName(mySelectedField.Parent)

        If fieldsAmbiguous Then
          documenter.Write(".")
          documenter.WriteFieldName(mySelectedField)

        End If
      Else
        NextJoin.DocumentPrecedingTable(documenter)
      End If

      If Condition IsNot Nothing Then
        documenter.NewLine()
        documenter.BeginBracket()
        documenter.Indent()
        Condition.Document(documenter)
        documenter.NewLine()
        documenter.EndBracket()
      End If

      If NextJoin IsNot Nothing Then
        documenter.NewLine()
        documenter.Indent()

        NextJoin.Document(documenter)
      End If

      documenter.NewLine()
      documenter.EndParanthesis()
    End Sub
  End Class

End Namespace
