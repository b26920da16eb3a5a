''' <summary>
''' Implemented by the objects of the description that carry hints for the user interface.
''' </summary>
Public Interface IHintable
    ReadOnly Property Hints() As HintBaseCollection
End Interface
