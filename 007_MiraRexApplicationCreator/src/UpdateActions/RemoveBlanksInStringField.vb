#Region "usings"

Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SqlServer

#End Region

Namespace UpdateActions

  ''' <summary>
  '''   Removes any blanks in the content of a string field.
  ''' </summary>
  ''' <remarks>
  '''   <note>This action does not work on SQL Server 7.0 as this 
  '''     version does not support <c>REPLACE</c>.</note>
  ''' </remarks>
  ''' <seealso cref="RemoveCharacterInStringField"/>
  Public Class RemoveBlanksInStringField
    Inherits RemoveCharacterInStringField

    ''' <summary>
    '''   Initializes a new instance with the specified arguments.
    ''' </summary>
    ''' <param name="field">The string field to remove any blanks from.</param>
    Public Sub New(ByVal field As StringField)
      ' A single space is passed, so every blank is removed and values made only of blanks become
      ' NULL.
      MyBase.New(field, " "c)
    End Sub

  End Class

End Namespace
