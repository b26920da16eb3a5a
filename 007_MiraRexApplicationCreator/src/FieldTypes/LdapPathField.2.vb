' String field for LDAP paths of at least 4 characters. A path counts as valid if
' LdapPathPartCollection.Parse accepts it.
Imports System

Imports MiraRex.Utilities
Imports MiraRex.Utilities.DirectoryServices

Namespace FieldTypes

  Public Class LdapPathField
    Inherits StringField

    Public Sub New(ByVal name As String,
                   ByVal isNullable As Boolean,
                   ByVal maxLength As Integer)
      MyBase.New(name, isNullable, 4, maxLength)
    End Sub


    Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
      Dim baseResult As String = MyBase.GetValueErrorMessage(value)
      If baseResult.Length = 0 AndAlso Not IsDBNull(value) Then
        Try
          ' The parsed result is discarded. An ArgumentException from the parser becomes the error
          ' message, while other exceptions propagate.
          LdapPathPartCollection.Parse(DirectCast(value, String))

        Catch ex As ArgumentException
          Return ex.Message
        End Try
      End If
      Return baseResult
    End Function

  End Class

End Namespace
