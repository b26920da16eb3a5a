Imports MiraRex.ApplicationCreator.FieldTypes

Namespace UpdateActions

  ''' <summary>
  ''' Class for dividing a string value into two values when a single char separator was found
  ''' </summary>
  Public Class DivideStringField
    Inherits UpdateActionBase
    ''' <summary>
    ''' Class for dividing a string field into two string fields when a single seperator is found.
    ''' </summary>
    ''' <param name="sourceField">The string field to be divided</param>
    ''' <param name="separator">The separator</param>
    ''' <param name="targetField1">The first target string field</param>
    ''' <param name="targetField2">The second target string field</param>
    Public Sub New(sourceField As StringField, separator As Char, targetField1 As StringField, targetField2 As StringField)
      MyBase.New(EnsureAttached(sourceField).Parent.Parent.Parent)
      ' The separator is placed unescaped inside an N'...' literal, so it must pass
      ' IsCharValidForSql.
      If Not IsCharValidForSql(separator) Then Throw New ArgumentException("separator must be a letter, digit or one of the characters  !#$%&()*+,-./:;<=>?@[\]^_{|}~", "separator")
      If targetField1 Is Nothing Then Throw New ArgumentNullException("targetField1")
      If targetField2 Is Nothing Then Throw New ArgumentNullException("targetField2")
      If sourceField.Parent Is Nothing Then Throw New ArgumentException("sourceField must be attachted to a table.", "sourceField")
      If sourceField.Parent IsNot targetField1.Parent Then Throw New ArgumentException("sourceField and targetField1 must belong to the same table.")
      If sourceField.Parent IsNot targetField2.Parent Then Throw New ArgumentException("sourceField and targetField2 must belong to the same table.")
      ' Both targets are set in one UPDATE, so they must be distinct columns.
      If targetField1 Is targetField2 Then Throw New ArgumentException("targetField1 and targetField2 must be different fields.")

      Me.mySourceField = sourceField
      Me.myTargetField1 = targetField1
      Me.myTargetField2 = targetField2
      Me.mySeparator = separator
    End Sub

    Private Shared Function EnsureAttached(sourceField As StringField) As StringField
      If sourceField.Parent Is Nothing Then Throw New ArgumentException("sourceField must be attachted to a table.", "sourceField")
      Return sourceField
    End Function

    ''' <summary>
    ''' returns whether there is valid string sql server representastion that when converted to nchar stays the same
    ''' </summary>
    ''' <param name="character">character</param>
    Public Shared Function IsCharValidForSql(character As Char) As Boolean
      ' This is shared with RemoveCharacterInStringField, which inserts its character into a
      ' literal the same way.
      Return Char.IsLetterOrDigit(character) OrElse ValidSpecialSeparators.IndexOf(character) >= 0
    End Function

    ''' <summary>
    ''' get the sql server update actions needed for version update
    ''' in versions less than 5.1.0 also performed after import.
    ''' </summary>
    Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String
      ' Only the first separator splits, and the source column is left unchanged. For example,
      ' "ab;cd;e" gives "ab" and "cd;e", ";x" gives NULL and "x", "x;" gives "x" and NULL, and "x"
      ' without a separator gives "x" and NULL. DATALENGTH / 2 is the character count including
      ' trailing blanks. All SET expressions read the pre-update values.
      Return String.Format("UPDATE {0} SET {2} = CASE WHEN {1} IS NULL THEN NULL ELSE CASE WHEN CHARINDEX(N'{4}', {1}) = 0 THEN {1} ELSE CASE WHEN CHARINDEX(N'{4}', {1}) = 1 THEN NULL ELSE SUBSTRING({1}, 1, CHARINDEX(N'{4}', {1}) - 1) END END END, {3} = CASE WHEN {1} IS NULL THEN NULL ELSE CASE WHEN CHARINDEX(N'{4}', {1}) = 0 THEN NULL ELSE CASE WHEN CHARINDEX(N'{4}', {1}) = DATALENGTH({1}) / 2 THEN NULL ELSE SUBSTRING({1}, CHARINDEX(N'{4}', {1}) + 1, DATALENGTH({1}) / 2 - CHARINDEX(N'{4}', {1})) END END END;", _
                           SqlServer.SqlScriptCreator.GetNativeTableName(mySourceField.Parent), _
                           SqlServer.SqlScriptCreator.GetFieldName(mySourceField, False, True), _
                           SqlServer.SqlScriptCreator.GetFieldName(myTargetField1, False, True), _
                           SqlServer.SqlScriptCreator.GetFieldName(myTargetField2, False, True), _
                           mySeparator)
    End Function

    Private ReadOnly mySourceField As StringField
    Private ReadOnly myTargetField1 As StringField
    Private ReadOnly myTargetField2 As StringField
    Private ReadOnly mySeparator As Char
  End Class
End Namespace
