Imports MiraRex.ApplicationCreator.FieldTypes
Imports System.Globalization
Imports System.Text

Namespace UpdateActions

  ''' <summary>
  ''' UpdateAction for changing a string fields Maxlength.
  ''' </summary>
  ''' <remarks>Will also change sql server check constraint.</remarks>
  Public Class ChangeStringFieldMaxLength
    Inherits CheckConstraintChangingActionBase

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="field">The field to change</param>
    ''' <param name="newMaxLength">The new MaxLength</param>
    Public Sub New(field As StringField, newMaxLength As Integer)
      MyBase.New(field.Parent.Parent.Parent)
      ' An unchanged length throws, since the script would have nothing to change.
      If newMaxLength = field.MaxLength Then Throw New ArgumentException("newMaxLength has the same value as field.MaxLength", "newMaxLength")
      Me.myField = field
      ' This must be computed before MaxLength is overwritten on the next line, or the comparison
      ' would be lost.
      Me.myWillGetSmaller = newMaxLength < field.MaxLength ' string will be truncated to maxLength
      field.MaxLength = newMaxLength
    End Sub

    ''' <summary>
    ''' get the sql server update actions needed for version update
    ''' in versions less than 5.1.0 also performed after import.
    ''' </summary>
    Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String
      Dim nullableString As String
      If Me.myField.IsNullable Then
        nullableString = "NULL"
      Else
        nullableString = "NOT NULL"
      End If

      Dim stringBuilder = New StringBuilder
      ' The check constraint is dropped first and recreated at the end, because SQL Server refuses
      ' to alter a column that a check constraint depends on.
      stringBuilder.Append(GetRemoveCheckScript(myField))
      If myWillGetSmaller Then
        ' Truncation must run before the ALTER, which fails on data that is too long. DATALENGTH
        ' counts bytes at two per character, so MaxLength 50 cuts values longer than 100 bytes.
        stringBuilder.Append(String.Format(CultureInfo.InvariantCulture, "UPDATE {0} SET {1} = SUBSTRING({1}, 1, {2}) WHERE DATALENGTH({1}) > {3};{4}", SqlServer.SqlScriptCreator.GetNativeTableName(myField.Parent), myField.Name, myField.MaxLength, myField.MaxLength * 2, Environment.NewLine))
      End If
      ' Nullability is stated explicitly so the ALTER keeps it, and the type name already reflects
      ' the new MaxLength.
      stringBuilder.Append(String.Format("ALTER TABLE {0} ALTER COLUMN {1} {2} {3};{4}", SqlServer.SqlScriptCreator.GetNativeTableName(Me.myField.Parent), Me.myField.Name, Me.myField.SqlServerTypeName, nullableString, Environment.NewLine))

      stringBuilder.Append(GetCreateCheckScript(myField))

      Return stringBuilder.ToString
    End Function

    Private ReadOnly myField As StringField
    Private ReadOnly myWillGetSmaller As Boolean
  End Class
End Namespace
