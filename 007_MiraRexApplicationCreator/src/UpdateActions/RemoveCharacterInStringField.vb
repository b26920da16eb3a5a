Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SqlServer

Namespace UpdateActions

  ''' <summary>
  '''   Removes a character in the content of a string field.
  ''' </summary>
  ''' <remarks>
  '''   <note>This action does not work on SQL Server 7.0 as this 
  '''     version does not support <c>REPLACE</c>.</note>
  ''' </remarks>
  ''' <seealso cref="RemoveBlanksInStringField"/>
  Public Class RemoveCharacterInStringField
    Inherits UpdateActionBase


#Region "Construction and Destruction"

    ''' <summary>
    '''   Initializes a new instance with the specified arguments.
    ''' </summary>
    ''' <param name="field">The string field to remove the character from.</param>
    ''' <param name="character">The character to remove. Must be a letter,
    '''   a digit or one of the valid special separators.</param>
    ''' <exception cref="ArgumentException">
    '''   <paramref name="character"/> is no letter, digit or one of the characters  
    '''   &nbsp;!#$%&amp;()*+,-./:;&lt;=&gt;?&#64;[\]^_{|}~.
    ''' </exception>
    Public Sub New(ByVal field As StringField, ByVal character As Char)
      MyBase.New(field.Parent.Parent.Parent)

      ' The character is embedded in N'...' literals, so it is held to the same set
      ' DivideStringField accepts.
      If Not (DivideStringField.IsCharValidForSql(character)) Then
        Throw New ArgumentException("character must be a letter, digit or one of the characters  !#$%&()*+,-./:;<=>?@[\]^_{|}~", "character")
      End If

      myField = field
      myCharacter = character
    End Sub


#End Region

#Region "Methods"

    ''' <summary>
    '''   Overrides <see cref="UpdateActionBase.GetSqlServerVersioningUpdateStatements"/>.
    ''' </summary>
    Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String
      ' REPLACE removes every occurrence and compares by the column collation. A result of zero
      ' length is stored as NULL rather than an empty string. Example with '-': 'a-b-' becomes
      ' 'ab' and '--' becomes NULL. Rows that are already NULL are skipped.
      Return String.Format(
        "UPDATE {0} SET {1} = CASE WHEN DATALENGTH(REPLACE({1}, N'{2}', N'')) = 0 THEN NULL ELSE REPLACE({1}, N'{2}', N'') END WHERE {1} IS NOT NULL;",
        SqlScriptCreator.GetNativeTableName(myField.Parent), _
        SqlScriptCreator.GetFieldName(myField, False, True), _
        myCharacter
      )
    End Function


#End Region

#Region "Fields"

    Private myField As StringField
    Private myCharacter As Char


#End Region

  End Class

End Namespace
