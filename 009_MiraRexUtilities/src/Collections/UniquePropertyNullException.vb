' Thrown by UniquePropertyItemsCollection.Validate when an item's unique property value is
' Nothing, before any other check; the constructors only forward to Exception.
Imports System
Imports System.Runtime.Serialization

Namespace Collections
	<Serializable()>
	Public Class UniquePropertyNullException
		Inherits Exception

		Public Sub New()
			MyBase.New()
		End Sub

		Public Sub New(ByVal message As String)
			MyBase.New(message)
		End Sub

		Public Sub New(ByVal message As String, ByVal inner As Exception)
			MyBase.New(message, inner)
		End Sub

		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub
	End Class
End Namespace
