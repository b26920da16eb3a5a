Option Strict On
Option Explicit On
Option Infer Off

Namespace Banking
  ''' <summary>
  ''' One direct debit of a SEPA incoming charge file: who is charged, how much, under which mandate.
  ''' </summary>
  Public Class SepaIncomingChargeTransaction
    Inherits SepaTransactionBase

    ''' <summary>The mandate's reference, 1 to 35 characters.</summary>
    Public Property MandateIdentification() As String = String.Empty

    ''' <summary>The day the debitor signed the mandate.</summary>
    Public Property DateOfSignature() As Date

    Private myDebitorIban As String = String.Empty

    ''' <summary>The debitor's IBAN; blanks are dropped.</summary>
    Public Property DebitorIban() As String
      Get
        Return myDebitorIban
      End Get
      Set(ByVal Value As String)
        myDebitorIban = NormalizeIban(Value)
      End Set
    End Property

    ''' <summary>The debitor's BIC; may stay empty.</summary>
    Public Property DebitorBic() As String = String.Empty

    Public Property DebitorName() As String = String.Empty

    Public Overrides Sub Check()
      MyBase.Check()
      If String.IsNullOrEmpty(MandateIdentification) Then Throw New PropertyNullException("MandateIdentification")
      If DateOfSignature = Date.MinValue Then Throw New PropertyNullException("DateOfSignature")
      CheckIban(DebitorIban, "DebitorIban")
      CheckBic(DebitorBic, "DebitorBic", True)
      CheckName(DebitorName, "DebitorName")
    End Sub
  End Class
End Namespace
