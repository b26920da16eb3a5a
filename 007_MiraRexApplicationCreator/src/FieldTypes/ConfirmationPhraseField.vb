' Represents a required text field that accepts only one fixed phrase. The base class is set up as
' non-nullable, with a length from 1 to the phrase length. Its checks run first, and only a value
' that passes them is compared with the phrase; on a mismatch the German message repeats the
' phrase.
Imports System.Data.SqlClient

Namespace FieldTypes

Public Class ConfirmationPhraseField
  Inherits StringField

  Public Sub New(ByVal name As String, ByVal confirmationPhrase As String)
    MyBase.New(name, False, 1, confirmationPhrase.Length)
    If String.IsNullOrEmpty(confirmationPhrase) Then Throw New ArgumentNullException("confirmationPhrase")
    myConfirmationPhrase = confirmationPhrase
  End Sub 'New


  Public ReadOnly Property ConfirmationPhrase As String
    Get
      Return myConfirmationPhrase
    End Get
  End Property 'ConfirmationPhrase


  Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
    GetValueErrorMessage = MyBase.GetValueErrorMessage(value)
    If GetValueErrorMessage.Length = 0 _
    Then
      ' The ordinal comparison is case-sensitive and culture-independent, so "Ja" does not match
      ' "ja".
      If String.CompareOrdinal(DirectCast(value, String), myConfirmationPhrase) <> 0 _
      Then
        GetValueErrorMessage = "Sie müssen exakt folgenden Text incl. Groß-/Kleinschreibung " _
                               & "eingeben:" & Environment.NewLine & Environment.NewLine & myConfirmationPhrase
      End If
    End If 'GetValueErrorMessage is ok
  End Function 'GetValueErrorMessage


  Private ReadOnly myConfirmationPhrase As String

End Class 'ConfirmationPhraseField

End Namespace 'MiraRex.ApplicationCreator.FieldTypes
