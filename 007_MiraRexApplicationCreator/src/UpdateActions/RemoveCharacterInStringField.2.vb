Imports MiraRex.ApplicationCreator.FieldTypes

Namespace UpdateActions

  ''' <summary>
  ''' UpdateAction for removing a character in a string field
  ''' </summary>
  Public Class RemoveCharacterInStringField
    Inherits UpdateActionBase

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="field">StringField</param>
    ''' <param name="character">Character</param>
    Public Sub New(field As StringField, character As Char)
      MyBase.New(field.Parent.Parent.Parent)
      ' The character is placed unescaped inside an N'...' literal, so it must pass the same check
      ' as in DivideStringField.
      If Not DivideStringField.IsCharValidForSql(character) Then Throw New ArgumentException("character must be a letter, digit or one of the characters  !#$%&()*+,-./:;<=>?@[\]^_{|}~", "character")
      Me.myField = field
      Me.myCharacter = character
    End Sub

    ''' <summary>
    ''' get sql server update actions needed for version update
    ''' in versions less than 5.1.0 also performed after import.
    ''' </summary>
    Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String
      ' Every occurrence is removed, and a value left empty becomes NULL. DATALENGTH is used
      ' instead of LEN, so a remaining " " is kept. REPLACE compares under the column's collation,
      ' so with a case-insensitive collation a letter is removed in both cases.
      Return String.Format("UPDATE {0} SET {1} = CASE WHEN DATALENGTH(REPLACE({1}, N'{2}', N'')) = 0 THEN NULL ELSE REPLACE({1}, N'{2}', N'') END WHERE {1} IS NOT NULL;", SqlServer.SqlScriptCreator.GetNativeTableName(Me.myField.Parent), SqlServer.SqlScriptCreator.GetFieldName(myField, False, True), myCharacter)
    End Function

    Private ReadOnly myField As StringField
    Private ReadOnly myCharacter As Char
  End Class


  ''' <summary>
  ''' UpdateAction for removing blanks(not line breaks) in a string field
  ''' </summary>
  Public Class RemoveBlanksInStringField
    Inherits RemoveCharacterInStringField

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(field As StringField)
      ' Only the space character is removed, while tabs and line breaks stay.
      MyBase.New(field, " "c)
    End Sub
  End Class

End Namespace
