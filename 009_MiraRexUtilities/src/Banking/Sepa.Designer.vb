'------------------------------------------------------------------------------
' Strongly typed access to the resources in Sepa.resx (the six XML templates of the SEPA generators).
'------------------------------------------------------------------------------

Option Strict On
Option Explicit On

Namespace My.Resources

    Friend Class Sepa

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("MiraRex.Utilities.Sepa", GetType(Sepa).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Shared ReadOnly Property SepaIncomingChargeHeaderXmlTemplate() As String
            Get
                Return ResourceManager.GetString("SepaIncomingChargeHeaderXmlTemplate")
            End Get
        End Property

        Friend Shared ReadOnly Property SepaIncomingChargeTransactionXmlTemplate() As String
            Get
                Return ResourceManager.GetString("SepaIncomingChargeTransactionXmlTemplate")
            End Get
        End Property

        Friend Shared ReadOnly Property SepaIncomingChargeFooterXmlTemplate() As String
            Get
                Return ResourceManager.GetString("SepaIncomingChargeFooterXmlTemplate")
            End Get
        End Property

        Friend Shared ReadOnly Property SepaOutgoingTransferHeaderXmlTemplate() As String
            Get
                Return ResourceManager.GetString("SepaOutgoingTransferHeaderXmlTemplate")
            End Get
        End Property

        Friend Shared ReadOnly Property SepaOutgoingTransferTransactionXmlTemplate() As String
            Get
                Return ResourceManager.GetString("SepaOutgoingTransferTransactionXmlTemplate")
            End Get
        End Property

        Friend Shared ReadOnly Property SepaOutgoingTransferFooterXmlTemplate() As String
            Get
                Return ResourceManager.GetString("SepaOutgoingTransferFooterXmlTemplate")
            End Get
        End Property

    End Class

End Namespace
