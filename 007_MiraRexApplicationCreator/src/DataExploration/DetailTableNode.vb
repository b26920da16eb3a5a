' A tree node that lists the detail rows pointing, through one reference field, at the master row
' held by the parent RowNode. The constructor ties the node to the form's table, and
' PopulateChildren loads the matching rows by the parent's primary key.
Imports System.Windows.Forms
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.Properties

Namespace DataExploration
	Public Class DetailTableNode
		Inherits TableNodeBase

#Region "Fields"
		Private myReference As ReferenceField
#End Region
#Region "Constructor"
		Friend Sub New(ByVal form As MasterForm, ByVal reference As ReferenceField)
			MyBase.New(form)

			If reference Is Nothing Then Throw New ArgumentNullException("reference")
			' The reference must belong to the form's own table; a reference named like its master
			' table keeps the plain node text, and any other gets its own name appended.
			If reference.Parent Is form.Table Then
				myReference = reference
				If Not reference.FriendlyName = reference.MasterTable.FriendlyName Then Text &= " (" & reference.FriendlyName & ")"
			Else
				Throw New ArgumentException("form and reference must refer to the same table.")
			End If
		End Sub
#End Region
#Region "Overrides"
		Protected Overrides Function ShallDisplayRow(ByVal row As System.Data.DataRow) As Boolean
			Return HierarchyReference Is Nothing OrElse HierarchyReference Is Reference OrElse Convert.IsDBNull(row(HierarchyReference.Name))
		End Function
		Public Overrides Function PopulateChildren() As Boolean
			Dim d As DataAccessor = New DataAccessor(Service.DBFactory, myReference.DetailView, myReference)
			' Rows are added only when LoadData reports at least one; the result is False whether
			' or not rows were found.
			If d.LoadData(False, DirectCast(Parent, RowNode).PrimaryKey) > 0 Then
				PopulateAllRows(d)
			End If

			Return False
		End Function
#End Region
#Region "Public Properties"
		Public ReadOnly Property Reference() As ReferenceField
			Get
				Return myReference
			End Get
		End Property
#End Region
	End Class
End Namespace
