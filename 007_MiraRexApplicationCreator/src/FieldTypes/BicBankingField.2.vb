' Validates a BIC string field of 8 to 11 characters by calling SepaHelper.IsValidBic once the
' base checks have passed.
Imports System
Imports MiraRex.Utilities.Banking

Namespace FieldTypes

  Public Class BicBankingField
    Inherits StringField
    Public Const DefaultFriendlyName As String = "BIC"

    ' BIC Kodex - http://www.bic-code.com/

    Public Sub New(ByVal isNullable As Boolean)
      ' This constructor fixes the column name to "Bic" and sets the default friendly name; the
      ' named constructor leaves FriendlyName as the base sets it.
      MyBase.New("Bic", isNullable, 8, 11)
      Me.FriendlyName = DefaultFriendlyName
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
      MyBase.New(name, isNullable, 8, 11)
    End Sub


    Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
      Dim result As String = MyBase.GetValueErrorMessage(value)
      ' The BIC check runs only when the base found no error and a value is present. The message
      ' wording depends on whether the field may stay empty.
      If result.Length = 0 AndAlso Not IsDBNull(value) Then

        If Not SepaHelper.IsValidBic(DirectCast(value, String)) Then
          If Me.IsNullable Then
            Return Me.FriendlyName &
                   " muss frei bleiben oder eine gültige BIC enthalten."
          Else
            Return Me.FriendlyName &
                   " muss eine gültige BIC enthalten."
          End If
        End If

      End If
      Return result
    End Function

  End Class

End Namespace
