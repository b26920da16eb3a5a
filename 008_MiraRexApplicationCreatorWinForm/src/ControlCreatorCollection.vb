' Keeps control creators in order and builds a field's control by asking each creator in turn. The
' first creator that sets info.Control wins. The registration order therefore decides precedence:
' a creator listed earlier takes any field that a later creator would also accept.
Imports MiraRex.ApplicationCreator
Imports MiraRex.Utilities.Collections

Public Class ControlCreatorCollection
    Inherits UniqueReferenceItemsCollection(Of ControlCreatorBase)

    Public Sub RegisterStandardControlCreators()
        Add(New ControlCreators.DataChangeRequestFieldControlCreator)
        Add(New ControlCreators.ProcedureInvocationInfoControlCreator)
        Add(New ControlCreators.BitmapAttachmentFieldControlCreator)
        Add(New ControlCreators.FileAttachmentFieldControlCreator)
        Add(New ControlCreators.BooleanFieldControlCreator)
        Add(New ControlCreators.TimeSpanTickFieldControlCreator)
        Add(New ControlCreators.GeographicalCoordinateFieldControlCreator)
        Add(New ControlCreators.LongIntegerFieldControlCreator)
        Add(New ControlCreators.EnumerationFieldControlCreator)
        Add(New ControlCreators.PercentFieldControlCreator)
        Add(New ControlCreators.IntegerFieldControlCreator)
        Add(New ControlCreators.DateTimeFieldControlCreator)
        Add(New ControlCreators.NumericFieldControlCreator)
        Add(New ControlCreators.FileNameFieldControlCreator)
        Add(New ControlCreators.DigitStringFieldControlCreator)
        Add(New ControlCreators.EncryptedStringFieldControlCreator)
        Add(New ControlCreators.EmailFieldControlCreator)
        Add(New ControlCreators.PhoneNumberFieldControlCreator)
        Add(New ControlCreators.UriFieldControlCreator)
        Add(New ControlCreators.StringFieldControlCreator)
        Add(New ControlCreators.QueryDefinitionFieldControlCreator)
        Add(New ControlCreators.ReferenceFieldControlCreator)
        Add(New ControlCreators.GuidFieldControlCreator)
        Add(New ControlCreators.MultiValueFieldControlCreator)
        Add(New ControlCreators.ArbitraryReferenceControlCreator)
    End Sub

    Public Function CreateControl(ByVal info As ControlCreatorInfo) As Control
        ' Each creator looks at info and may set info.Control, and the loop stops at the first
        ' non-Nothing result. If none sets it, Nothing is returned. If info.Control was already
        ' set before the call, the loop returns right after the first creator.
        For Each u As ControlCreatorBase In Me
            u.CreateControl(info)
            If info.Control IsNot Nothing Then Return info.Control
        Next
        Return Nothing
    End Function

    Public Sub New()
        MyBase.New()
    End Sub
End Class
