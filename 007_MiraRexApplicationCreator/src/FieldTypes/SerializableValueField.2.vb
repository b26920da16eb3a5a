' Generic field that stores values of type T as XML text produced by XmlSerializer. Serialize and
' Deserialize convert between T and string, mapping null or DBNull to DBNull in one direction and
' to the configured null value in the other. FormatValue, ConvertToPoor and ConvertToRich are all
' built on these two methods. Values that implement ISerializationPreparation get hooks around
' each conversion.
Imports System
Imports System.IO
Imports System.Xml.Serialization
Imports System.Data
Imports MiraRex.Utilities

Namespace FieldTypes

  Public Class SerializableValueField(Of T)
    Inherits XmlField
    Implements IDataGateRichTyped(Of String, T)


    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal nullValue As T)
      MyBase.New(name, isNullable)

      ' Deserialize and ConvertToRich return this null value whenever input is missing.
      myNullValue = nullValue
    End Sub


    ' Gibt den Typ der zu serialisierenden Daten zurück.
    Public ReadOnly Property DataTypeToSerialize As Type
      Get
        Return GetType(T)
      End Get
    End Property


    Private ReadOnly myNullValue As T

    ' Der Nullwert dieses Felds.
    Public ReadOnly Property NullValue As T
      Get
        Return myNullValue
      End Get
    End Property


    ' Serialisiert einen Wert in das Format, das dieses Feld verwendet.
    Public Function Serialize(ByVal value As Object) As Object
      If value Is Nothing OrElse IsDBNull(value) Then
        Return DBNull.Value
      ElseIf TypeOf value Is T Then

        ' A new serializer for T is created on each call.
        Dim serializer As New XmlSerializer(DataTypeToSerialize)
        Using writer As New StringWriter()
          Dim sp As ISerializationPreparation = TryCast(value, ISerializationPreparation)
          If sp Is Nothing Then
            serializer.Serialize(writer, value)
          Else
            ' The object is prepared before writing and restored with RecoverFromSerialization
            ' once the XML text has been written.
            sp.PrepareForSerialization()
            serializer.Serialize(writer, value)
            sp.RecoverFromSerialization()
          End If
          Return writer.ToString()
        End Using

      Else
        Throw New ArgumentException("value must be of type T.", "value")
      End If
    End Function

    ' Deserialisiert einen Wert aus dem Format, das dieses Feld verwendet.
    Public Function Deserialize(ByVal serializedValue As Object) As T
      If serializedValue Is Nothing OrElse IsDBNull(serializedValue) Then
        Return myNullValue
      Else

        Dim serializer As New XmlSerializer(DataTypeToSerialize)
        ' The DirectCast requires a String, so other non-null input throws an
        ' InvalidCastException.
        Using reader As New StringReader(DirectCast(serializedValue, String))
          Dim result As T = DirectCast(serializer.Deserialize(reader), T)
          Dim sp As ISerializationPreparation = TryCast(DirectCast(result, Object), ISerializationPreparation)
          If sp IsNot Nothing Then
            ' After reading, only the recovery hook runs, so the object can rebuild any state that
            ' was not serialized.
            sp.RecoverFromSerialization()
          End If
          Return result
        End Using

      End If
    End Function


    ' Gibt einen Anzeigetext für einen Wert des Felds zurück.
    Public Overrides Function FormatValue(ByVal transaction As IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal value As Object) As String
      If value Is Nothing OrElse IsDBNull(value) Then
        Return String.Empty
      ElseIf value.GetType() Is DataTypeToSerialize Then
        Return MyBase.FormatValue(transaction, ignoreArbitraryRestrictions, value)
      Else
        Return MyBase.FormatValue(transaction, ignoreArbitraryRestrictions, Me.Deserialize(value))
      End If
    End Function


    ' Implementation of IDataGateRichTyped.
    Protected Overrides ReadOnly Property DataGateRichTypeFullName(ByVal nullable As Boolean) As String
      Get
        Return GetType(T).FullName
      End Get
    End Property


    ' Converts a value between "rich" representation (as XML text) and "poor"
    ' representation (the type the value is originally represented in).

    Public Overridable Shadows Function ConvertToPoor(ByVal value As T) As String Implements IDataGateRichTyped(Of String, T).ConvertToPoor
      ' Nothing becomes an empty string, which ConvertToRich turns back into NullValue rather than
      ' Nothing.
      If value Is Nothing Then
        Return String.Empty
      Else

        Dim result As Object = Me.Serialize(value)
        If IsDBNull(result) Then
          Return String.Empty
        Else
          Return DirectCast(result, String)
        End If

      End If
    End Function

    Public Overridable Shadows Function ConvertToRich(ByVal value As String) As T Implements IDataGateRichTyped(Of String, T).ConvertToRich
      ' Both null and the empty string map to NullValue.
      If String.IsNullOrEmpty(value) Then
        Return NullValue
      Else
        Return Me.Deserialize(value)
      End If
    End Function

  End Class

End Namespace
