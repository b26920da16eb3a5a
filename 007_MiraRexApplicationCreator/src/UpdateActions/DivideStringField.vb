Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SqlServer

Namespace UpdateActions

  ''' <summary>
  '''   Splits the content of a string field into two new fields.
  ''' </summary>
  ''' <remarks>
  '''   <note>This action solely works on SQL Server 2000 or later.</note>
  ''' </remarks>
  Partial Public Class DivideStringField
    Inherits UpdateActionBase

    ''' <summary>
    '''   Returns whether the specified char is valid for SQL.
    ''' </summary>
    ''' <param name="character">The character to check.</param>
    ''' <returns><see langword="true"/>, if <paramref name="character"/> is a letter, a digit
    '''   or one of the valid special separators; otherwise <see langword="false"/>.</returns>
    ''' <remarks><see cref="IsCharValidForSql"/> returns not only <c>true</c> for letters and digits,
    '''   but for a defined set of special non-identifier characters too.</remarks>
    Public Shared Function IsCharValidForSql(ByVal character As Char) As Boolean
      ' Char.IsLetterOrDigit follows Unicode, so accented and other non-ASCII letters and digits
      ' also pass.
      Return Char.IsLetterOrDigit(character) OrElse ValidSpecialSeparators.IndexOf(character) >= 0
    End Function

    Private Shared Function EnsureAttached(ByVal sourceField As StringField) As StringField
      If sourceField.Parent Is Nothing Then
        Throw New ArgumentException("sourceField must be attachted to a table.", "sourceField")
      End If
      Return sourceField
    End Function

    ''' <summary>
    '''   Initializes a new instance with the specified arguments.
    ''' </summary>
    ''' <param name="sourceField">The string field to split into 
    '''   <paramref name="targetField1"/> and <paramref name="targetField2"/>. Must be
    '''   attachted to a table.</param>
    ''' <param name="separator">The character which have been used to divide
    '''   the original string.
    '''   Must be a letter, a digit or one of the valid special separators.</param>
    ''' <param name="targetField1">The first field.</param>
    ''' <param name="targetField2">The second field.</param>
    ''' <exception cref="ArgumentException">
    '''   <paramref name="separator"/> is no letter, digit or valid special separator.<br/>-or-<br/>
    '''   <paramref name="sourceField"/> does not belong to a table.<br/>-or-<br/>
    '''   <paramref name="sourceField"/> and <paramref name="targetField1"/> do not belong to the same
    '''   table. Same with <paramref name="sourceField"/> and <paramref name="targetField2"/>.<br/>-or-<br/>
    '''   <paramref name="targetField1"/> and <paramref name="targetField2"/> are the same field.</exception>
    ''' <exception cref="ArgumentNullException">
    '''   <paramref name="targetField1"/> is <see langword="Nothing"/> (<c>null</c>) in C#).<br/>-or-<br/>
    '''   <paramref name="targetField2"/> is <see langword="Nothing"/> (<c>null</c>) in C#).</exception>
    Public Sub New(ByVal sourceField As StringField, ByVal separator As Char, ByVal targetField1 As StringField, ByVal targetField2 As StringField)
      MyBase.New(EnsureAttached(sourceField).Parent.Parent.Parent)

      ' The separator is written inside N'...' literals in the generated UPDATE, so only this
      ' restricted set is accepted.
      If Not IsCharValidForSql(separator) Then
        Throw New ArgumentException("separator must be a letter, digit or one of the characters  !#$%&()*+,-./:;<=>?@[\]^_{|}~", "separator")
      End If

      If targetField1 Is Nothing Then
        Throw New ArgumentNullException("targetField1")
      End If
      If targetField2 Is Nothing Then
        Throw New ArgumentNullException("targetField2")
      End If
      If sourceField.Parent IsNot targetField1.Parent Then
        Throw New ArgumentException("sourceField and targetField1 must belong to the same table.")
      End If
      If sourceField.Parent IsNot targetField2.Parent Then
        Throw New ArgumentException("sourceField and targetField2 must belong to the same table.")
      End If
      ' Both targets are assigned in one SET clause, and SQL Server rejects the same column named
      ' twice there.
      If targetField1 Is targetField2 Then
        Throw New ArgumentException("targetField1 and targetField2 must be different fields.")
      End If

      ' The source column is only read. The UPDATE leaves it unchanged.
      mySourceField = sourceField
      myTargetField1 = targetField1
      myTargetField2 = targetField2
      mySeparator = separator
    End Sub

    ''' <summary>
    '''   Overrides <see cref="UpdateActionBase.GetSqlServerVersioningUpdateStatements"/>.
    ''' </summary>
    Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String
      ' Only the first separator splits, so 'a-b-c' gives 'a' and 'b-c'. DATALENGTH / 2 is the
      ' character count for two-byte text, trailing blanks included. Example 'ab-cd' with '-':
      ' CHARINDEX is 3 and the length is 5, so target 1 = SUBSTRING(1, 2) = 'ab' and target 2 =
      ' SUBSTRING(4, 5 - 3) = 'cd'. With no separator, the whole value goes to target 1 and NULL
      ' to target 2. A separator in first or last position gives NULL for that side. A NULL source
      ' gives NULL for both.
      Return String.Format(
        "UPDATE {0} SET {2} = CASE WHEN {1} IS NULL THEN NULL ELSE CASE WHEN CHARINDEX(N'{4}', {1}) = 0 THEN {1} ELSE CASE WHEN CHARINDEX(N'{4}', {1}) = 1 THEN NULL ELSE SUBSTRING({1}, 1, CHARINDEX(N'{4}', {1}) - 1) END END END, {3} = CASE WHEN {1} IS NULL THEN NULL ELSE CASE WHEN CHARINDEX(N'{4}', {1}) = 0 THEN NULL ELSE CASE WHEN CHARINDEX(N'{4}', {1}) = DATALENGTH({1}) / 2 THEN NULL ELSE SUBSTRING({1}, CHARINDEX(N'{4}', {1}) + 1, DATALENGTH({1}) / 2 - CHARINDEX(N'{4}', {1})) END END END;",
        SqlScriptCreator.GetNativeTableName(mySourceField.Parent), _
        SqlScriptCreator.GetFieldName(mySourceField, False, True), _
        SqlScriptCreator.GetFieldName(myTargetField1, False, True), _
        SqlScriptCreator.GetFieldName(myTargetField2, False, True), _
        mySeparator
        )
    End Function

#Region "Fields"

    Private mySourceField As StringField
    Private myTargetField1 As StringField
    Private myTargetField2 As StringField
    Private mySeparator As Char
    ''' <summary>The characters besides letters and digits that may stand inside an N'...' literal (the same list as the separator's error message).</summary>
    Private Const ValidSpecialSeparators As String = " !#$%&()*+,-./:;<=>?@[\]^_{|}~"

#End Region

  End Class

End Namespace
