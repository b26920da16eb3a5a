Imports System.Environment
Imports MiraRex.Utilities

Namespace FieldTypes

  ''' <summary>
  '''   This represents a <see cref="XmlField">field</see> that stores an object
  '''   instance in the database as serialized XML.
  ''' </summary>
  ''' <remarks>
  '''   <para>
  '''     It does not support computations, aggregations or restrictions, except
  '''     fixed values. It is therefore not suitable for use in ad hoc queries.
  '''   </para>
  ''' </remarks>
  '''
  Public Class ObjectField

    Inherits SerializableValueField(Of Object)


    ''' <exclude/>
    '''
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal nullValue As Object)

      MyBase.New(name, isNullable, nullValue)

    End Sub


    ''' <exclude/>
    '''
    Public Overrides Function ConvertToRich(value As String) As Object

      ' Empty text already comes back as NullValue from the base.
      Dim richValue As Object = MyBase.ConvertToRich(value)
      Dim richString As String = TryCast(richValue, String)

      ' Replacing NewLine with vbLf first keeps existing CR characters from doubling. For example,
      ' "a" & vbCrLf & "b" and "a" & vbLf & "b" both end up as "a" & NewLine & "b".
      If richString IsNot Nothing Then
        ' Convert line breaks, if any, to the standard used internally by the
        ' operating system.

        richValue =
            richString.Replace(NewLine, vbLf).Replace(vbLf, NewLine)
      End If

      Return richValue

    End Function

  End Class

End Namespace
