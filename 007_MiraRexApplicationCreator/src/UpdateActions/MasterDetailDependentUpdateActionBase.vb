' Base class for actions that move data between a field in a master table and a field in one of
' its detail tables. The constructor finds the detail table's reference to the master table and
' checks that both fields have the same type. It then keeps both fields, which subclasses read
' through the two protected properties.
Option Strict On
Option Explicit On

Imports MiraRex.ApplicationCreator.FieldTypes

Namespace UpdateActions

	Public MustInherit Class MasterDetailDependentUpdateActionBase
		Inherits UpdateActionBase

		Private myFieldInMasterTable As Field
		Private myFieldInDetailTable As Field

		Protected Sub New(ByVal fieldInMasterTable As Field, ByVal fieldInDetailTable As Field)
			MyBase.New(fieldInMasterTable.Parent.Parent.Parent)

			If fieldInDetailTable Is Nothing Then Throw New ArgumentNullException("fieldInDetailTable")

			'Referenzfeld ermitteln und Parameter überprüfen
			Dim reference As ReferenceField = fieldInDetailTable.Parent.FindReferenceField(fieldInMasterTable.Parent)
			' FindReferenceField must return a reference, and that reference must point at the
			' master field's own table; otherwise the pair is rejected.
			If reference Is Nothing OrElse reference.MasterTable IsNot fieldInMasterTable.Parent Then Throw New ArgumentException("fieldInDetailTable must be a field of a uniquely identifiable detail table of the table of fieldInMasterTable")
			' The runtime types are compared exactly, so a subclass paired with its base field
			' type is also rejected.
			If fieldInMasterTable.GetType() IsNot fieldInDetailTable.GetType() Then Throw New ArgumentException("fieldInMasterTable and fieldInDetailTable must be of the same field type.")

			Me.myFieldInMasterTable = fieldInMasterTable
			Me.myFieldInDetailTable = fieldInDetailTable
		End Sub

		Protected ReadOnly Property FieldInMasterTable() As Field
			Get
				Return Me.myFieldInMasterTable
			End Get
		End Property

		Protected ReadOnly Property FieldInDetailTable() As Field
			Get
				Return Me.myFieldInDetailTable
			End Get
		End Property

	End Class
End Namespace
