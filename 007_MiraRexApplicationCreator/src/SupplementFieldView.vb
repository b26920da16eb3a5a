' Pairs a select-view procedure with the name of its primary-key column and the fields that the
' view returns. Both public constructors go through NewInternal, which checks that the procedure's
' usage is SelectView and copies the result fields in order. Check repeats the usage test and adds
' the rule that at least one result field must exist, which construction alone does not enforce.
' For keyed collections, the item's unique value is its SelectView procedure.
Option Strict On
Option Explicit On
Option Infer Off


Imports MiraRex.Utilities
Imports MiraRex.Utilities.Collections

Public Class SupplementFieldView
	Implements ICheckable
	Implements Collections.IUniqueProperty(Of Procedure)

	Private mySelectView As Procedure
	Private myPrimaryKeyFieldName As Identifier
	Private myResultFields As New SupplementFieldViewResultFieldCollection(True)

	''' <summary>
	''' Shared body of both constructors. A Nothing entry in resultFields throws partway through the
	''' loop, after the earlier entries were added; because this runs during construction, the
	''' half-built object is never returned to a caller.
	''' </summary>
	Private Sub NewInternal(ByVal selectView As Procedure, ByVal primaryKeyFieldName As String, ByVal ParamArray resultFields As Field())
		If selectView Is Nothing Then Throw New ArgumentNullException("selectView")
		If selectView.Usage <> ProcedureUsage.SelectView Then Throw New ArgumentException("selectView.Usage must be ProcedureUsage.SelectView.", "selectView")
		' An empty name is rejected with ArgumentNullException, the same as Nothing.
		If String.IsNullOrEmpty(primaryKeyFieldName) Then Throw New ArgumentNullException("primaryKeyFieldName")

		myPrimaryKeyFieldName = New Identifier(primaryKeyFieldName)
		mySelectView = selectView

		For Each resultField As Field In resultFields
			If resultField Is Nothing Then Throw New ArgumentException("resultFields must not contain Nothing.")
			Me.myResultFields.Add(resultField)
		Next resultField
	End Sub

	''' <summary>
	''' Uses "ID" as the primary-key column name.
	''' </summary>
	Public Sub New(ByVal selectView As Procedure, ByVal ParamArray resultFields As Field())
		Me.NewInternal(selectView, "ID", resultFields)
	End Sub

	Public Sub New(ByVal selectView As Procedure, ByVal primaryKeyFieldName As String, ByVal ParamArray resultFields As Field())
		Me.NewInternal(selectView, primaryKeyFieldName, resultFields)
	End Sub

	Public Property PrimaryKeyFieldName() As String
		Get
			Return Me.myPrimaryKeyFieldName.Name
		End Get
		Set(ByVal value As String)
			Me.myPrimaryKeyFieldName.Name = value
		End Set
	End Property

	Public ReadOnly Property SelectView() As Procedure
		Get
			Return Me.mySelectView
		End Get
	End Property

	Public ReadOnly Property ResultFields() As SupplementFieldViewResultFieldCollection
		Get
			Return Me.myResultFields
		End Get
	End Property

	''' <summary>
	''' Throws on the first broken rule, testing the usage before the field count.
	''' </summary>
	Public Sub Check() Implements ICheckable.Check
		If Me.mySelectView.Usage <> ProcedureUsage.SelectView Then Throw New CheckFailureException("SelectView.Usage must be ProcedureUsage.SelectView.")
		If Me.myResultFields.Count = 0 Then Throw New CheckFailureException("ResultFields must contain at least one field.")
	End Sub

	''' <summary>
	''' The unique value is the read-only SelectView, so no change can legitimately be reported;
	''' both notification handlers throw InvalidOperationException, and neither event is raised in
	''' this class.
	''' </summary>
	Public Sub OnUniquePropertyChanged(ByVal e As System.EventArgs) Implements Collections.IUniqueProperty(Of Procedure).OnUniquePropertyChanged
		Throw New InvalidOperationException
	End Sub

	Public Sub OnUniquePropertyChanging(ByVal e As Collections.UniquePropertyChangingEventArgs(Of Procedure)) Implements Collections.IUniqueProperty(Of Procedure).OnUniquePropertyChanging
		Throw New InvalidOperationException
	End Sub

	Public Event UniquePropertyChanged As EventHandler Implements Collections.IUniqueProperty(Of Procedure).UniquePropertyChanged

	Public ReadOnly Property UniquePropertyValue() As Procedure Implements Collections.IUniqueProperty(Of Procedure).UniquePropertyValue
		Get
			Return Me.SelectView
		End Get
	End Property

	Public Event UniquePropertyChanging As EventHandler(Of Collections.UniquePropertyChangingEventArgs(Of Procedure)) Implements Collections.IUniqueProperty(Of Procedure).UniquePropertyChanging
End Class
