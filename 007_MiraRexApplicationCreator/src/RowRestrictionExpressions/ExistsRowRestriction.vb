' Represents an EXISTS test over a table, optionally extended by a join chain and a filter
' Condition from JoinableBase. Document writes an indented, readable rendering, and
' GetSqlServerCondition produces EXISTS(SELECT * FROM ... joins WHERE ...). The field source of
' the sub-query is derived from the caller's: FindView becomes the visibility view and any other
' source becomes the native table, while the parameter-table settings pass through unchanged.
Imports System.Text
Imports MiraRex.ApplicationCreator.SqlServer

Namespace RowRestrictionExpressions

  Public Class ExistsRowRestriction
    Inherits JoinableBase
    Implements IRowRestrictionExpression

    ''' <summary>
    ''' Table the sub-query selects from; it is set once in the constructor and is never Nothing.
    ''' </summary>
    Private myTable As Table

    Public Sub New(ByVal table As Table)
      If table Is Nothing Then
        Throw New ArgumentNullException("table")
      End If

      myTable = table
    End Sub

    Public Sub Check() Implements IRowRestrictionExpression.Check
    End Sub

    Public Sub Document(documenter As RowRestrictionDocumenter) Implements IRowRestrictionExpression.Document
      documenter.BeginParanthesisBlock("EXISTS")
      documenter.Indent()

      ' When joins follow, DocumentPrecedingTable writes the chain's starting table, so the table
      ' name is written here only when there is no join.
      If NextJoin Is Nothing Then
        documenter.WriteTableName(myTable)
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

    Public Function GetSqlServerCondition(args As GetSqlServerConditionArgs) As String Implements ISqlServerCondition.GetSqlServerCondition
      Dim restArgs As GetSqlServerConditionArgs

      ' For example, when called with FindView, the table, joins and WHERE inside EXISTS read from
      ' the visibility view; with NativeTable or any other source they read from the native table.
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

      Dim sqlScript As New StringBuilder(
        String.Format("EXISTS(SELECT * FROM {0}", SqlScriptCreator.GetTableSource(myTable, restArgs.FieldSource))
      )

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

    ''' <summary>
    ''' All three overloads build a Join that starts from myTable and ends at the given field's
    ''' Parent table; the one-argument form defaults to an inner join.
    ''' </summary>
    Public Overrides Function AddJoin(field As FieldTypes.GuidField) As Join
      Return AddJoin(field, JoinType.InnerJoin)
    End Function

    Public Overrides Function AddJoin(field As FieldTypes.GuidField, joinType As JoinType) As Join
      Return AddJoin(New Join(myTable, Nothing, field.Parent, field, joinType))
    End Function

    Public Overrides Function AddJoin(precedingField As FieldTypes.GuidField, field As FieldTypes.GuidField, joinType As JoinType) As Join
      Return AddJoin(New Join(myTable, precedingField, field.Parent, field, joinType))
    End Function
  End Class

End Namespace
