' A named provider says whether it handles an extension given without its dot, and fills a
' document from FillDocumentArgs, returning a Boolean.
Namespace DocumentFilling
Public Interface IDocumentFiller
    ReadOnly Property ProviderName() As String
    Function CanHandle(ByVal extensionWithoutDot As String) As Boolean
    Function FillDocument(ByVal args As FillDocumentArgs) As Boolean
End Interface
End Namespace
