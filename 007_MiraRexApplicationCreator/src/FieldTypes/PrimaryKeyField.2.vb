' Defines the GUID primary key column named ID, which is non-nullable and marked as a system
' field. It emits the column DDL with ROWGUIDCOL, a table-named primary key constraint and a
' NEWID() default. Values are shown to people through the owning table's row description, both in
' .NET through FormatValue and in SQL through GetSqlToStringExpression, which joins the fields of
' the row-describing index. Most members read Parent, so they assume the field already belongs to
' a table.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Text
Imports MiraRex.Utilities

Namespace FieldTypes
  '''*****************************************************************************
  ''' <summary>
  ''' The field used to identify tables
  ''' </summary>
  ''' <remarks></remarks>
  '''*****************************************************************************
  Public Class PrimaryKeyField
    Inherits TableGuidFieldBase

    Friend Sub New()
      MyBase.New("ID", False)
      SetSystemField()
    End Sub

    'see inherits from Field
    Public Overrides Function GetSqlServerFieldScript(ByVal fieldNameFillLength As Integer) As String
      Dim result As New StringBuilder
      result.Append(MyBase.GetSqlServerFieldScript(fieldNameFillLength))
      result.Append(" ROWGUIDCOL")
      ' The constraint name comes from the table name, e.g. a table named Customer yields
      ' CONSTRAINT PK_Customer PRIMARY KEY.
      result.Append(String.Format(" CONSTRAINT PK_{0} PRIMARY KEY", Parent.Name))
      ' This is a reference comparison: the key is clustered only when the table's default index
      ' is the very same object as its primary key index, and nonclustered otherwise.
      If (Parent.DefaultIndex Is Parent.PrimaryKeyIndex) Then result.Append(" CLUSTERED") Else result.Append(" NONCLUSTERED")
      result.Append(String.Format(" CONSTRAINT {0} DEFAULT(NEWID())", SqlServer.SqlScriptCreator.GetDefaultConstraintName(Me)))
      Return result.ToString
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns a string representing the specified value of the Field.
    ''' </summary>
    ''' <param name="value">The value to be formatted as string.</param>
    ''' <returns>The String representing the Value.</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Overrides Function FormatValue(ByVal transaction As System.Data.IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal value As Object) As String
      ' With no value, or no parent table whose row description could be consulted, the inherited
      ' formatting is used instead.
      If value Is Nothing OrElse Convert.IsDBNull(value) OrElse Parent Is Nothing Then
        Return MyBase.FormatValue(transaction, ignoreArbitraryRestrictions, value)
      ElseIf DirectCast(value, Guid).Equals(Guid.Empty) Then
        Return String.Empty
      Else
        Return Parent.RowDescription(transaction, DirectCast(value, Guid), ignoreArbitraryRestrictions)
      End If
    End Function


    'see inherits from Field
    Public Overrides Function GetSqlToStringExpression(ByVal tableAliasToUse As String, ByVal nestingLevel As Integer, ByVal potentialGroupByExpressions As Specialized.StringCollection) As String
      Dim separator As String = ", "
      Dim formatter As ConcatenatingRowDescriptionFormatter = TryCast(Parent.RowDescriptionFormatter, ConcatenatingRowDescriptionFormatter)
      If formatter IsNot Nothing Then
        separator = formatter.Separator
      End If

      ' A temporary StringField formats the separator as a T-SQL string literal so it can be
      ' concatenated with the field expressions on the server.
      Dim formattedSeparatorString As String = New StringField("F", False, 1, 1024).FormatValueForSqlServer(separator)

      Dim sb As New StringBuilder

      For Each indexField As IndexField In Parent.RowDescribingIndex.Fields
        ' The separator goes only between parts and only when it is non-empty. For example, index
        ' fields A and B with ", " give A + ', ' + B, while an empty separator gives A followed
        ' directly by B.
        If sb.Length > 0 AndAlso separator.Length > 0 Then
          sb.Append(" + ")
          sb.Append(formattedSeparatorString)
          sb.Append(" + ")
        End If
        ' When the row-describing index contains this key field itself, the base implementation is
        ' used, which keeps this override from calling itself.
        If indexField.Field Is Me Then
          sb.Append(MyBase.GetSqlToStringExpression(tableAliasToUse, nestingLevel, potentialGroupByExpressions))
        Else
          sb.Append(indexField.Field.GetSqlToStringExpression(tableAliasToUse, nestingLevel, potentialGroupByExpressions))
        End If
      Next

      Return sb.ToString
    End Function

    Public Overrides ReadOnly Property IsValueHumanReadable() As Boolean
      Get
        Return False
      End Get
    End Property

    Public Overrides ReadOnly Property IsSortable() As Boolean
      Get
        Return (Parent IsNot Nothing)
      End Get
    End Property

    Public Overrides ReadOnly Property DisplayInSearchResults() As Boolean
      Get
        Return False
      End Get
    End Property

    'documented in factory class Table
    Public Overrides ReadOnly Property ReferencedTable() As Table
      Get
        ' A primary key refers to its own table, so the owning table is returned as the referenced
        ' table.
        Return Parent
      End Get
    End Property

  End Class
End Namespace
