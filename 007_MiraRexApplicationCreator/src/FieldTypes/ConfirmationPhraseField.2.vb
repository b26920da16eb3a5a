Option Strict On
Option Explicit On

Imports System.ComponentModel

Namespace FieldTypes
    Partial Public Class ConfirmationPhraseField
        Inherits StringField

        ''' <summary>
        ''' Limits a string field to one exact phrase. The constructor caps the base field's length
        ''' at the phrase length and stores the phrase. The error check runs the base validation
        ''' first and only then compares the value ordinally with the phrase.
        ''' </summary>
        Public Sub New(name As String, confirmationPhrase As String)
            ' The maximum length equals the phrase length, so longer input already fails in the
            ' base check.
            MyBase.New(name, False, 1, confirmationPhrase.Length)
            If String.IsNullOrEmpty(confirmationPhrase) Then
                Throw New ArgumentNullException("confirmationPhrase")
            End If
            myConfirmationPhrase = confirmationPhrase
        End Sub

        Public ReadOnly Property ConfirmationPhrase As String
            Get
                Return myConfirmationPhrase
            End Get
        End Property

        Public Overrides Function GetValueErrorMessage(value As Object) As String
            ' An empty base result means the value passed, and only then is it cast and compared.
            ' For the phrase "DELETE", the input "delete" passes the length check of 6 but fails
            ' here.
            Dim result As String = MyBase.GetValueErrorMessage(value)
            ' Ordinal comparison: case, accents and whitespace must match exactly.
            If result.Length = 0 AndAlso String.CompareOrdinal(DirectCast(value, String), myConfirmationPhrase) <> 0 Then
                ' The message repeats the stored phrase after a blank line, so the user sees the
                ' exact text to type.
                result = "Sie müssen exakt folgenden Text incl. Groß-/Kleinschreibung eingeben:" & Environment.NewLine & Environment.NewLine & myConfirmationPhrase
            End If
            Return result
        End Function
    End Class
End Namespace
