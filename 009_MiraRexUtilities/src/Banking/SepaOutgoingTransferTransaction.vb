Option Strict On
Option Explicit On
Option Infer Off

Namespace Banking
  ''' <summary>
  ''' One credit transfer of a SEPA outgoing transfer file: who receives how much.
  ''' </summary>
  Public Class SepaOutgoingTransferTransaction
    Inherits SepaTransactionBase

    Public Property CreditorName() As String = String.Empty

    Private myCreditorIban As String = String.Empty

    ''' <summary>The creditor's IBAN; blanks are dropped.</summary>
    Public Property CreditorIban() As String
      Get
        Return myCreditorIban
      End Get
      Set(ByVal Value As String)
        myCreditorIban = NormalizeIban(Value)
      End Set
    End Property

    Public Property CreditorBic() As String = String.Empty

    Public Overrides Sub Check()
      MyBase.Check()
      CheckName(CreditorName, "CreditorName")
      CheckIban(CreditorIban, "CreditorIban")
      CheckBic(CreditorBic, "CreditorBic", False)
    End Sub
  End Class
End Namespace
