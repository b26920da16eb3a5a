' Bundles the context an action runs in: the table, the row the action was invoked on, the forms
' involved and the data accessor. The constructor requires a table and an accessor. The master
' form and form must both be given or both be Nothing, while the invoking row may be Nothing.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Data

Public Class TableActionArgs
	Private myTable As Table
	Private myInvokingRow As DataRow
	Private myMasterForm As MasterForm ' May be Nothing
	''' <summary>
	''' The <see cref="DataFormBase">form</see> invoking this <see cref="TableActionArgs">action's arguments</see>,
	''' or null if the action is requested from a context in which no form is present.
	''' </summary>
	Private myForm As DataFormBase
	Private myAccessor As DataAccessor

	Public Sub New(ByVal table As Table, ByVal invokingRow As DataRow, ByVal masterForm As MasterForm, ByVal form As DataFormBase, ByVal accessor As DataAccessor)
		If table Is Nothing Then Throw New ArgumentNullException("table")
		' Comparing the two null tests rejects exactly the cases where one form is given and the
		' other is not.
		If (masterForm Is Nothing) <> (form Is Nothing) Then Throw New ArgumentException("masterForm and form must both be given oder both be null.")
		If accessor Is Nothing Then Throw New ArgumentNullException("accessor")
		Me.myTable = table
		Me.myInvokingRow = invokingRow
		Me.myMasterForm = masterForm
		Me.myForm = form
		Me.myAccessor = accessor
	End Sub

	Public ReadOnly Property Table() As Table
		Get
			Return Me.myTable
		End Get
	End Property

	Public ReadOnly Property InvokingRow() As DataRow
		Get
			Return Me.myInvokingRow
		End Get
	End Property

	''' <summary>
	''' Reads the row's "ID" column as a Guid; with no invoking row the result is Guid.Empty.
	''' </summary>
	Public ReadOnly Property InvokingPrimaryKey() As Guid
		Get
			If Me.myInvokingRow Is Nothing Then
				Return Guid.Empty
			Else
				Return CType(Me.myInvokingRow("ID"), Guid)
			End If
		End Get
	End Property

	' May be Nothing
	Public ReadOnly Property MasterForm() As MasterForm
		Get
			Return Me.myMasterForm
		End Get
	End Property

	Public ReadOnly Property Form() As DataFormBase
		Get
			Return Me.myForm
		End Get
	End Property

	Public ReadOnly Property Accessor() As DataAccessor
		Get
			Return Me.myAccessor
		End Get
	End Property
End Class
