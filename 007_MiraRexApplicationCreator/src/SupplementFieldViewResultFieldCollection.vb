#Region "Usings"
Imports MiraRex.Utilities.Collections
#End Region

''' <summary>
''' Collection of <see cref="Field"/> to be be validated by 
''' <see cref="SupplementFieldView"/>s.
''' </summary>
''' <remarks>
''' Accepts only <see cref="SupplementFieldView.ResultFields">ResultFields</see> 
''' which have a name that occurs only once in this collection.
''' </remarks>
Public Class SupplementFieldViewResultFieldCollection
	Inherits UniquePropertyItemsCollection(Of String, Field)

#Region "Constructors"

	''' <summary>
	''' Creates a new <see cref="SupplementFieldViewResultFieldCollection"/>.
	''' </summary>
	''' <param name="checkChanges">
	'''		Specifies whether to enforce collection locks.
	'''		Same as <see cref="Utilities.Collections.LockableCollection(Of TItem).CheckChanges">CheckChanges</see>.
	''' </param>
	Public Sub New(ByVal checkChanges As Boolean)
		MyBase.new(checkChanges)
	End Sub

#End Region

#Region "Properties"

	''' <summary>
	''' Gets an item of this collection by its name.
	''' </summary>
	''' <value>An item with the given name or Nothing.</value>
	Default Public Overloads ReadOnly Property Item(ByVal fieldName As String) As Field
		Get
			' This is a linear search that returns the first match. Names are unique in this
			' collection, so at most one field can match.
			For Each resultField As Field In Me
				If resultField.Name = fieldName Then
					Return resultField
				End If
			Next
			' An unknown name returns Nothing instead of throwing, so callers must test the
			' result.
			Return Nothing
		End Get
	End Property

#End Region
End Class
