' Serializable field for any object, with a null value chosen by the caller.
Imports System

Namespace FieldTypes

  Public Class ObjectField
    Inherits SerializableValueField(Of Object)

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal nullValue As Object)
      MyBase.New(name, isNullable, nullValue)
    End Sub


    Public Overrides Function ConvertToRich(ByVal value As String) As Object
      Dim result As Object = MyBase.ConvertToRich(value)
      Dim resultString As String = TryCast(result, String)
      If resultString IsNot Nothing Then
        ' String results get their line breaks normalized: CRLF is first reduced to LF, and every
        ' LF is then expanded to Environment.NewLine. Mixed input therefore ends up with uniform
        ' breaks and no doubled carriage returns.
        result = resultString.Replace(Environment.NewLine, vbLf).Replace(vbLf, Environment.NewLine)
      End If
      Return result
    End Function

  End Class

End Namespace
