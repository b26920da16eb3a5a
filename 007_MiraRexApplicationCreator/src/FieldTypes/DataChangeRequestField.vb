' Declares a SerializableValueField holding a DataChangeRequestInfo, passing Nothing as the base
' constructor's third argument.
Namespace FieldTypes

    Public Class DataChangeRequestField
        Inherits SerializableValueField(Of DataChangeRequests.DataChangeRequestInfo)

        Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
            MyBase.New(name, isNullable, Nothing)
        End Sub

    End Class

End Namespace
