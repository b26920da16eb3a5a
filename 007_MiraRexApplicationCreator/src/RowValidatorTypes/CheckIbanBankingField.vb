' Validates IBAN values row by row. The constructor fixes the field, and CheckRow reads that
' column, skips null values and passes any other value, cast to String, to SepaHelper.IsValidIban.
' When that check fails, it sets an error message and focuses the IBAN field.
Imports System.Data
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.Utilities.Banking
Imports MiraRex.Utilities

Namespace RowValidatorTypes


  ''' <summary>
  ''' A row validator that checks whether an IBAN is valid.
  ''' <seealso cref="SepaHelper.IsValidIban"/>
  ''' </summary>
  Public Class CheckIbanBankingField
    Inherits RowValidatorBase

    Public ReadOnly Property IbanField As IbanBankingField
      Get
        Return _IbanField
      End Get
    End Property
    Private ReadOnly _IbanField As IbanBankingField

    Public Sub New(action As RowValidatorAction, ibanField As IbanBankingField)
      MyBase.New(action)
      If ibanField Is Nothing Then Throw New ArgumentNullException("ibanField")
      _IbanField = ibanField
    End Sub

    Public Overrides Sub CheckRow(args As CheckRowArgs)
      If args Is Nothing Then Throw New ArgumentNullException("args")

      Dim value = args.Row(IbanField.Name)

      ' A DBNull value leaves the row without an error, so this validator does not report an empty
      ' IBAN.
      If Convert.IsDBNull(value) Then Return
      If Not SepaHelper.IsValidIban(DirectCast(value, String)) Then
        args.ErrorMessage = "Diese IBAN konnte nicht erfolgreich überprüft werden."
        args.FocusField = IbanField
      End If
    End Sub

  End Class
End Namespace
