' Defines the ID column that every table gets as its GUID primary key. The column script adds
' ROWGUIDCOL, a PK_ constraint that is clustered or nonclustered depending on the table's default
' index, and a NEWID() default. For display, a key value is turned into its row's description
' through the parent table. In SQL, the row-describing index fields are concatenated with the
' formatter's separator. Most members read Parent, so the field must already belong to a table.
Imports System.ComponentModel
Imports System.Data
Imports System.Text
Imports MiraRex.ApplicationCreator.SqlServer

Namespace FieldTypes
Public Class PrimaryKeyField

    Inherits TableGuidFieldBase

    ''' <summary>
    ''' Only this assembly can create it. It is always named ID, is not nullable and is flagged as a
    ''' system field.
    ''' </summary>
    Friend Sub New()
        MyBase.New("ID", False)
        Me.SetSystemField()
    End Sub

    Public Overrides Function GetSqlServerFieldScript(ByVal fieldNameFillLength As Integer) As String

        Dim result As New StringBuilder

        result.Append(MyBase.GetSqlServerFieldScript(fieldNameFillLength))
        result.Append(" ROWGUIDCOL")
        ' A table named Customer yields "CONSTRAINT PK_Customer PRIMARY KEY".
        result.Append(String.Format(" CONSTRAINT PK_{0} PRIMARY KEY", Me.Parent.Name))
        ' This is a reference comparison: the key is clustered only when the table's default index
        ' is the primary-key index object itself.
        If (Me.Parent.DefaultIndex Is Me.Parent.PrimaryKeyIndex) Then
            result.Append(" CLUSTERED")
        Else
            result.Append(" NONCLUSTERED")
        End If
        ' The NEWID() default lets the server generate the GUID when an insert leaves it out.
        result.Append(String.Format(" CONSTRAINT {0} DEFAULT(NEWID())", SqlScriptCreator.GetDefaultConstraintName(Me)))

        Return result.ToString

    End Function

    Public Overrides Function FormatValue(ByVal transaction As IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal value As Object) As String
        ' With no value or no parent table, there is nothing to look up, so the base formatting is
        ' used.
        If (value Is Nothing) OrElse Convert.IsDBNull(value) OrElse Me.Parent Is Nothing Then
            Return MyBase.FormatValue(transaction, ignoreArbitraryRestrictions, value)
        Else
            Dim id As Guid = CType(value, Guid)
            ' An empty GUID shows as empty text instead of being looked up.
            If id.Equals(Guid.Empty) Then
                Return String.Empty
            Else
                Return Me.Parent.RowDescription(transaction, id, ignoreArbitraryRestrictions)
            End If
        End If
    End Function

    Public Overrides Function GetSqlToStringExpression(ByVal tableAliasToUse As String, ByVal nestingLevel As Integer, ByVal potentialGroupByExpressions As System.Collections.Specialized.StringCollection) As String
        Dim result As New StringBuilder

        ' The separator is ", " unless the table's formatter is a concatenating one that supplies
        ' its own.
        Dim concatenatingRowDescriptionFormatter As ConcatenatingRowDescriptionFormatter = TryCast(Me.Parent.RowDescriptionFormatter, ConcatenatingRowDescriptionFormatter)
        Dim separator As String = ", "
        If concatenatingRowDescriptionFormatter IsNot Nothing Then
            separator = concatenatingRowDescriptionFormatter.Separator
        End If
        ' The temporary string field is used only to turn the separator into a SQL string literal.
        Dim tempTextField As New StringField("F", False, 1, 1024)
        Dim textFieldSeparator As String = tempTextField.FormatValueForSqlServer(separator)

        For Each Fld As IndexField In Parent.RowDescribingIndex.Fields
            If result.Length > 0 AndAlso separator.Length > 0 Then result.Append(" + " & textFieldSeparator & " + ")
            ' For this field, the base expression is used. Calling this override again would
            ' re-enter this same method.
            If Fld.Field Is Me Then
                result.Append(MyBase.GetSqlToStringExpression(tableAliasToUse, nestingLevel, potentialGroupByExpressions))
            Else
                result.Append(Fld.Field.GetSqlToStringExpression(tableAliasToUse, nestingLevel, potentialGroupByExpressions))
            End If
        Next
        Return result.ToString
    End Function

    Public Overrides ReadOnly Property IsValueHumanReadable() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property IsSearchable() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property IsSortable() As Boolean
        Get
            ' Sorting depends on the parent table, so a detached key is not sortable.
            Return Not Me.Parent Is Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property DisplayInSearchResults() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property ReferencedTable() As Table
        Get
            Return Me.Parent
        End Get
    End Property

    Public Overrides ReadOnly Property IsValidForInteractiveAdHocQuery() As Boolean
        Get
            Return True
        End Get
    End Property

End Class
End Namespace
