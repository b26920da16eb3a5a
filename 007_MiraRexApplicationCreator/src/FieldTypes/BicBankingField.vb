Namespace FieldTypes

  ''' <summary>
  '''   Stores a BIC in its electronic form in the database.
  ''' </summary>
  '''
  Public Class BicBankingField

    Inherits StringField


    ''' <summary>
    '''   Creates a new instance of the <see cref="BicBankingField" /> class
    '''   with default values.
    ''' </summary>
    '''
    Public Sub New(ByVal isNullable As Boolean)

      ' The default name is "Bic", with a stored length of 8 to 11 characters.
      MyBase.New("Bic", isNullable, 8, 11)

      MyBase.FriendlyName = DefaultFriendlyName

    End Sub


    ''' <exclude />
    '''
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)

      MyBase.New(name, isNullable, 8, 11)

    End Sub


    ''' <exclude />
    '''
    Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String

      Dim message As String

      message = MyBase.GetValueErrorMessage(value)
      ' Runs only after the base checks pass and only for non-NULL values. Validity is decided by
      ' SepaHelper.IsValidBic.
      If message.Length = 0 AndAlso
         Not TypeOf value Is DBNull AndAlso
         Not Utilities.Banking.SepaHelper.IsValidBic(DirectCast(value, String)) Then
        ' Nullable fields mention that leaving the field empty is also allowed.
        If IsNullable Then
          message = FriendlyName & " muss frei bleiben oder eine gültige BIC enthalten."
        Else
          message = FriendlyName & " muss eine gültige BIC enthalten."
        End If
      End If

      Return message

    End Function

  End Class

End Namespace
