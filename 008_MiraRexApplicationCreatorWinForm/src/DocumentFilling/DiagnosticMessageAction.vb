' Names three diagnostic message actions with the fixed values 0, 1 and 2.
Namespace DocumentFilling
Public Enum DiagnosticMessageAction
    Start = 0
    Message = 1
    Finish = 2
End Enum
End Namespace
