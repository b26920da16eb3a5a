' Thrown by UniquePropertyItemsCollection when an item's unique property value is missing from
' ValidUniquePropertiesCollection, whether on adding, on changing the value or on assigning a new
' valid-values list; the constructors only forward to Exception.
Imports System
Imports System.Runtime.Serialization

Namespace Collections
	<Serializable(), Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId:="InValid")>
	Public Class ItemUniquePropertyNotInValidPropertiesException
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
