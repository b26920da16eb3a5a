' Field that stores a DataChangeRequestInfo serialized as XML, with Nothing as its null value.
Imports System
Imports MiraRex.ApplicationCreator.DataChangeRequests

Namespace FieldTypes
Public Class DataChangeRequestField
  Inherits SerializableValueField(Of DataChangeRequestInfo)

  Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
    MyBase.New(name, isNullable, Nothing)
  End Sub
End Class
End Namespace
