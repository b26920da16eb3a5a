Imports System.Text.RegularExpressions

Namespace FieldTypes

  ''' <summary>
  '''   Stores an IBAN in its electronic form in the database.
  ''' </summary>
  '''
  Public Class IbanBankingField

    Inherits StringField


    ''' <summary>
    '''   Creates a new instance of the <see cref="IbanBankingField" /> class
    '''   with default values.
    ''' </summary>
    '''
    Public Sub New(ByVal isNullable As Boolean)

      ' The default name is "Iban", with a stored length of 22 to 27 characters.
      MyBase.New("Iban", isNullable, 22, 27)

      MyBase.FriendlyName = DefaultFriendlyName

    End Sub


    ''' <exclude />
    '''
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)

      MyBase.New(name, isNullable, 22, 27)

    End Sub


    ''' <exclude />
    '''
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean,
                   ByVal minLength As Integer, ByVal maxLength As Integer)

      MyBase.New(name, isNullable, minLength, maxLength)

    End Sub


    ''' <exclude />
    '''
    Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String

      Dim message As String

      message = MyBase.GetValueErrorMessage(value)
      ' The pattern check runs only after the base checks pass and only for non-NULL values.
      If message.Length = 0 AndAlso Not TypeOf value Is DBNull Then
        ' Spaces are removed before matching, so grouped input such as "DE89 3704 …" is tested
        ' without them. The country code must be upper case.
        If Not Regex.IsMatch(DirectCast(value, String).Replace(" ", String.Empty), "^[A-Z]{2,2}[0-9]{2,2}[a-zA-Z0-9]{1,30}$") Then
          message = "Die IBAN im Feld " & Name & " ist ungültig."
        End If
      End If

      Return message

    End Function

  End Class

End Namespace
