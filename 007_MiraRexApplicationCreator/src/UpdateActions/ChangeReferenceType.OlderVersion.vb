Option Infer On 

Imports MiraRex.ApplicationCreator.DataAccessorTypes
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace UpdateActions
    ' <summary>
    ' Creates an UpdateAction which changes the ReferenceType of a field (and propagates this change to the dependent reference fields).
    ' </summary>
    Partial Public Class ChangeReferenceType
        Inherits RecursiveUpdateActionBase

    End Class
End Namespace
