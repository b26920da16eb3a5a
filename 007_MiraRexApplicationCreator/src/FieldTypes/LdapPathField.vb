Imports MiraRex.Utilities
Imports MiraRex.Utilities.DirectoryServices

Namespace FieldTypes

  ''' <summary>
  ''' 	Stores an LDAP path in the database.
  ''' </summary>
  ''' 
  Public Class LdapPathField

    Inherits StringField


    ' Creates a new instance of the LdapPathField class.

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal maxLength As Integer)
      ' Minimum length 4. The maximum is up to the caller.
      MyBase.New(name, isNullable, 4, maxLength)
    End Sub


    ' Checks whether the field's value is correct, returning a message if it is
    ' not.

    Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
      Dim result As String

      result = MyBase.GetValueErrorMessage(value)

      If result.Length = 0 AndAlso Not TypeOf value Is DBNull Then
        Try
          ' The parse result is discarded, since parsing only serves as the check. Only an
          ' ArgumentException becomes a message; other exceptions propagate.
          LdapPathPartCollection.Parse(DirectCast(value, String))
        Catch ex As ArgumentException
          result = ex.Message
        End Try
      End If

      Return result
    End Function

  End Class

End Namespace
