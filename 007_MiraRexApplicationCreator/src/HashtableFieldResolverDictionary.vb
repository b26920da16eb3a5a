' Resolves field values from a dictionary keyed by Field, which callers fill through the inherited
' Dictionary members. FieldValue never returns Nothing: a missing key and a stored Nothing value
' both come back as DBNull.Value.
Imports System.Collections.Generic

''' <summary>The HashtableFieldResolverDictionary class provides an implementation of the IFieldValueResolver interface, which resolves the requested field values from a pre-set hash table.</summary>
<Serializable()>
Public Class HashtableFieldResolverDictionary
    Inherits Dictionary(Of Field, Object)
    Implements IFieldValueResolver

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The Serializable dictionary needs this constructor to be deserialized; it hands the stored
    ''' entries to Dictionary's own serialization constructor.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public ReadOnly Property FieldValue(ByVal field As Field) As Object Implements IFieldValueResolver.FieldValue
        Get
            If field Is Nothing Then Throw New ArgumentNullException("field")

            If ContainsKey(field) Then
                Dim Value As Object = Item(field)
                If Value Is Nothing Then
                    Return DBNull.Value
                Else
                    Return Value
                End If
            Else
                Return DBNull.Value
            End If
        End Get
    End Property
End Class
