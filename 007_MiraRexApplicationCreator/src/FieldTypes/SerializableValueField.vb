' Stores values of type T as XML text produced by XmlSerializer and turns such text back into T.
' Serialize and Deserialize do the conversion, mapping Nothing and DBNull to DBNull and to the
' configured null value respectively. They also call the ISerializationPreparation hooks when the
' value supports them. FormatValue, ConvertToPoor and ConvertToRich are all built on these two
' methods.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports MiraRex.Utilities

Namespace FieldTypes

  ''' <summary>
  '''   This represents a <see cref="XmlField">field</see> that stores an
  '''   object instance in the database as serialized XML.
  ''' </summary>
  ''' <remarks>
  '''   <para>
  '''     It does not support computations, aggregations or restrictions,
  '''     except fixed values. It is therefore not suitable for use in ad hoc
  '''     queries or as search field in data grids.
  '''   </para>
  ''' </remarks>
  '''
  Public Class SerializableValueField(Of T)

    Inherits XmlField

    Implements IDataGateRichTyped(Of String, T)


    ''' <exclude />
    '''
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal nullValue As T)

      MyBase.New(name, isNullable)

      ' Deserialize and ConvertToRich return this value for Nothing, DBNull or empty input instead
      ' of attempting to parse.
      myNullValue = nullValue

    End Sub


    ''' <exclude />
    '''
    Public ReadOnly Property DataTypeToSerialize As Type

      Get
        Return GetType(T)
      End Get

    End Property


    ''' <exclude />
    '''
    Public ReadOnly Property NullValue As T

      Get
        Return myNullValue
      End Get

    End Property


    ''' <exclude />
    '''
    Public Function Serialize(
          ByVal value As Object, ByVal removeStringCharactersInvalidForXml As Boolean) As Object

      If (value Is Nothing) OrElse (TypeOf value Is DBNull) Then
        Return DBNull.Value

      Else

        ' When T is Object every value passes this test; otherwise a mismatched value raises
        ' ArgumentException below.
        If TypeOf value Is T Then

          Dim serializer As XmlSerializer = New XmlSerializer(DataTypeToSerialize)

          ' Cleaning applies only when the value is a String. Each character that XML cannot hold
          ' is dropped, while a valid high and low surrogate pair is copied whole and the index
          ' skips its second half. Example: 'a', U+0001, 'b' becomes "ab".
          If removeStringCharactersInvalidForXml Then
            Dim siToFix As String = TryCast(value, String)

            If siToFix IsNot Nothing Then
              Dim highFences As StringBuilder = New StringBuilder(siToFix.Length)
              Dim index As Integer

              For index = 0 To siToFix.Length - 1
                Dim sc As Char = siToFix.Chars(index)

                If XmlConvert.IsXmlChar(sc) Then
                  highFences.Append(sc)
                ElseIf index < siToFix.Length - 1 AndAlso XmlConvert.IsXmlSurrogatePair(siToFix.Chars(index + 1), sc) Then
                  highFences.Append(sc).Append(siToFix.Chars(index + 1))
                  index += 1
                End If
              Next

              ' A string made entirely of characters XML cannot hold is stored as DBNull rather
              ' than as an empty serialization.
              If highFences.Length = 0 Then
                Return DBNull.Value
              End If
              value = highFences.ToString()
            End If
          End If


          Using writer As StringWriter = New StringWriter()
            ' Values implementing ISerializationPreparation are prepared before writing and
            ' recovered afterwards, so the caller's instance returns to its normal state.
            Dim si As ISerializationPreparation = TryCast(value, ISerializationPreparation)

            If si Is Nothing Then
              serializer.Serialize(writer, value)

            Else
              si.PrepareForSerialization()
              serializer.Serialize(writer, value)
              si.RecoverFromSerialization()
            End If

            Return writer.ToString()
          End Using

        Else
          Throw New ArgumentException("value must be of type T.", "value")
        End If

      End If

    End Function


    ''' <exclude />
    '''
    Public Function Serialize(ByVal value As Object) As Object

      Return Serialize(value, False)

    End Function


    ''' <exclude />
    '''
    Public Function Deserialize(ByVal serializedValue As Object) As T

      ' Nothing and DBNull return the null value given to the constructor; any other input is
      ' converted with CStr and parsed as XML.
      If (serializedValue Is Nothing) OrElse (TypeOf serializedValue Is DBNull) Then
        Return myNullValue

      Else

        Dim serializer As XmlSerializer = New XmlSerializer(DataTypeToSerialize)

        Using reader As StringReader = New StringReader(CStr(serializedValue))
          Dim value As T = DirectCast(serializer.Deserialize(reader), T)
          ' Only the recover hook runs after reading, which matches the state Serialize leaves the
          ' value in.
          Dim si As ISerializationPreparation = TryCast(value, ISerializationPreparation)
          If si IsNot Nothing Then
            si.RecoverFromSerialization()
          End If
          Return value
        End Using

      End If

    End Function


    ''' <exclude />
    '''
    Public Overrides Function FormatValue(
          ByVal transaction As IDbTransaction,
          ByVal ignoreArbitraryRestrictions As Boolean,
          ByVal value As Object) As String

      If (value Is Nothing) OrElse (TypeOf value Is DBNull) Then
        Return String.Empty

      Else

        ' Only an exact type match counts as already deserialized. Anything else is taken as
        ' stored XML text, deserialized, and formatted as the value it holds.
        If value.GetType() Is DataTypeToSerialize Then
          Return MyBase.FormatValue(transaction, ignoreArbitraryRestrictions, value)
        Else
          Return MyBase.FormatValue(transaction, ignoreArbitraryRestrictions, Deserialize(value))
        End If

      End If

    End Function


    ''' <exclude />
    '''
    Protected Overrides ReadOnly Property DataGateRichTypeFullName(nullable As Boolean) As String

      Get
        ' The rich type name follows T, so each closed generic form reports its own type.
        Return GetType(T).FullName()
      End Get

    End Property


    ''' <exclude />
    '''
    Public Overridable Function ConvertToPoor(value As T) As String Implements IDataGateRichTyped(Of String, T).ConvertToPoor
      ' Nothing maps to an empty string, and so does a DBNull result from Serialize, so the poor
      ' form never carries DBNull.
      If value Is Nothing Then
        Return String.Empty
      Else
        Dim dbValue As Object = Serialize(value)

        If TypeOf dbValue Is DBNull Then
          Return String.Empty
        Else
          Return CStr(dbValue)
        End If
      End If
    End Function

    ''' <exclude />
    '''
    Public Overridable Function ConvertToRich(value As String) As T Implements IDataGateRichTyped(Of String, T).ConvertToRich
      ' Null or empty text returns the configured null value, which pairs with the empty string
      ' ConvertToPoor produces.
      If String.IsNullOrEmpty(value) Then
        Return myNullValue
      Else
        Return Deserialize(value)
      End If
    End Function

    Private ReadOnly myNullValue As T

  End Class

End Namespace
