' Ordered collection of string key/value pairs, looked up by each pair's Key. Adding a second pair
' with an existing key throws ArgumentException.
Imports System.Collections.ObjectModel


Namespace FieldTypes
Public Class TemplateValueCollection
	Inherits KeyedCollection(Of String, KeyValuePair(Of String, String))

	Protected Overrides Function GetKeyForItem(ByVal item As KeyValuePair(Of String, String)) As String
		Return item.Key
	End Function

	Public Overloads Sub Add(ByVal key As String, ByVal value As String)
		MyBase.Add(New KeyValuePair(Of String, String)(key, value))
	End Sub
End Class
End Namespace
