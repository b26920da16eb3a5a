Namespace VBCoding
  ''' <summary>
  ''' Implemented by objects whose values have a .NET data type in the generated Visual Basic code.
  ''' </summary>
  Public Interface IVbType
    ReadOnly Property DataType() As Type
  End Interface
End Namespace
