Option Strict On
Option Explicit On

Namespace UpdateActions

	''' <summary>
	''' Argumente zum Verschieben eines Feldes zwischen Tabellen
	''' </summary>
	Public Class MoveFieldBetweenTablesSubActionArgs
		''' <summary>
		''' The constructor is the only place these fields are assigned, and they are exposed only
		''' through read-only properties, so an instance keeps the values it was built with.
		''' </summary>
		Private mySubactions As UpdateActionBaseCollection
		Private myFieldToMove As Field
		Private myTargetTable As Table
		Private myTargetField As Field

		''' <summary>
		''' All four arguments are required; each Nothing throws ArgumentNullException.
		''' </summary>
		Public Sub New(ByVal subActions As UpdateActionBaseCollection, ByVal fieldToMove As Field, ByVal targetTable As Table, ByVal targetField As Field)
			' Arguments are checked in parameter order, so if several are Nothing the exception
			' names the first one. For example, with subActions and fieldToMove both Nothing it
			' reports "subactions".
			If subActions Is Nothing Then Throw New System.ArgumentNullException("subactions")
			If fieldToMove Is Nothing Then Throw New ArgumentNullException("fieldToMove")
			If targetTable Is Nothing Then Throw New ArgumentNullException("targetTable")
			If targetField Is Nothing Then Throw New ArgumentNullException("targetField")

			Me.mySubactions = subActions
			Me.myFieldToMove = fieldToMove
			Me.myTargetTable = targetTable
			Me.myTargetField = targetField
		End Sub

		''' <summary>
		''' Returns the collection reference that was handed to the constructor, unchanged.
		''' </summary>
		Public ReadOnly Property SubActions() As UpdateActionBaseCollection
			Get
				Return Me.mySubactions
			End Get
		End Property

		''' <summary>
		''' Returns the field given to the constructor as the one to move.
		''' </summary>
		Public ReadOnly Property FieldToMove() As Field
			Get
				Return Me.myFieldToMove
			End Get
		End Property

		Public ReadOnly Property TargetTable() As Table
			Get
				Return Me.myTargetTable
			End Get
		End Property

		Public ReadOnly Property TargetField() As Field
			Get
				Return Me.myTargetField
			End Get
		End Property
	End Class

End Namespace
