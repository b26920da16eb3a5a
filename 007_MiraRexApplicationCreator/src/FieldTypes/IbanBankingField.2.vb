' String field for an IBAN, 22 to 27 characters by default. The third constructor allows other
' length limits, and a pattern check runs after the base validation.
Imports System
Imports System.Text.RegularExpressions

Namespace FieldTypes

  Public Class IbanBankingField
    Inherits StringField
    Public Const DefaultFriendlyName As String = "IBAN"

    Public Sub New(ByVal isNullable As Boolean)
      MyBase.New("Iban", isNullable, 22, 27)
      Me.FriendlyName = DefaultFriendlyName
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
      MyBase.New(name, isNullable, 22, 27)
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minLength As Integer, ByVal maxLength As Integer)
      MyBase.New(name, isNullable, minLength, maxLength)
    End Sub


    Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
      Dim result As String = MyBase.GetValueErrorMessage(value)
      If result.Length = 0 AndAlso Not IsDBNull(value) Then

        ' Spaces are removed before matching, so grouped input passes. The pattern requires two
        ' uppercase letters, two digits, and then 1 to 30 letters or digits. The check covers only
        ' this character layout.
        Dim checkText As String = DirectCast(value, String).Replace(" ", String.Empty)
        If Not Regex.IsMatch(checkText, "\A[A-Z]{2,2}[0-9]{2,2}[a-zA-Z0-9]{1,30}\z") Then
          ' The message uses the technical Name rather than FriendlyName.
          Return "Die IBAN im Feld " & Me.Name & " ist ungültig."
        End If
      End If

      Return result
    End Function

  End Class

End Namespace
