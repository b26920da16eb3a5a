' Base of the actions a table offers, driven by a TableActionOptions flag set fixed at
' construction. MayOffer decides from the invoking row's state and the form type whether the
' action applies at all. CanOffer adds the condition on arbitrary restrictions, and subclasses do
' the work in Action.
Option Strict On
Option Explicit On
Option Infer Off

''' <summary>
''' Represents a type of action used in predefined <see cref="TableAction">TableActions</see>
''' which, in turn, are offered to the user, who can then select them.
''' </summary>
''' <seealso cref="TableActionBaseCollection"></seealso>
Public MustInherit Class TableActionBase
	Inherits NamedObject

	Private myOptions As TableActionOptions

	Protected Sub New(ByVal name As String, ByVal options As TableActionOptions)
		MyBase.New(name)
		Me.myOptions = options
	End Sub

	Public ReadOnly Property Options() As TableActionOptions
		Get
			Return Me.myOptions
		End Get
	End Property

	''' <summary>
	''' True only when every requested bit is set: with options A Or B, asking for A gives True,
	''' while asking for A Or C gives False.
	''' </summary>
	Default Public ReadOnly Property AreOptionsSet(ByVal options As TableActionOptions) As Boolean
		Get
			Return (Me.myOptions And options) = options
		End Get
	End Property

	''' <summary>
	''' A missing form needs AllowedWithoutForm, and master and detail forms each need their own
	''' flag; any other form type is accepted.
	''' </summary>
	Public Function IsSuitableForForm(ByVal form As DataFormBase) As Boolean
		If form Is Nothing Then
			Return (Me.myOptions And TableActionOptions.AllowedWithoutForm) <> 0
		ElseIf (Me.myOptions And TableActionOptions.AllowedOnMasterForm) = 0 AndAlso TypeOf (form) Is MasterForm Then
			Return False
		ElseIf (Me.myOptions And TableActionOptions.AllowedOnDetailForm) = 0 AndAlso TypeOf (form) Is DetailForm Then
			Return False
		Else
			Return True
		End If
	End Function

	''' <summary>
	''' Each row state Unchanged, Added or Modified, and the absence of a row, needs its matching
	''' flag. Any other row state passes straight on to the form test.
	''' </summary>
	Public Overridable Function MayOffer(ByVal args As TableActionArgs) As Boolean
		If args Is Nothing Then Throw New ArgumentNullException("args")

		If (Me.myOptions And TableActionOptions.AllowedOnUnchangedRow) = 0 AndAlso _
				args.InvokingRow IsNot Nothing AndAlso args.InvokingRow.RowState = DataRowState.Unchanged Then

			Return False
		ElseIf (Me.myOptions And TableActionOptions.AllowedOnAddedRow) = 0 AndAlso _
				args.InvokingRow IsNot Nothing AndAlso args.InvokingRow.RowState = DataRowState.Added Then

			Return False
		ElseIf (Me.myOptions And TableActionOptions.AllowedOnModifiedRow) = 0 AndAlso _
				args.InvokingRow IsNot Nothing AndAlso args.InvokingRow.RowState = DataRowState.Modified Then

			Return False
		ElseIf (Me.myOptions And TableActionOptions.AllowedOnNoRow) = 0 AndAlso _
				args.InvokingRow Is Nothing Then

			Return False
		Else
			Return Me.IsSuitableForForm(args.Form)
		End If
	End Function

	Public Overridable Function CanOffer(ByVal args As TableActionArgs) As Boolean
		If args Is Nothing Then Throw New ArgumentNullException("args")

		' Tests the flag through the default indexer on Me; the restrictions are read from the
		' global application description, not from args.
		If Me(TableActionOptions.OnlyWithArbitraryRestrictionsFilled) AndAlso Not DefaultObjects.ApplicationDescription.Database.ArbitraryRestrictions.AreAllFilled Then
			Return False
		Else
			Return True
		End If
	End Function

	Public MustOverride Sub Action(ByVal args As TableActionArgs)

	Public Overrides Function ExcludeFullTypeNameFromDocumentation() As Boolean
		Return False ' I want to see what actual type it is.
	End Function

End Class
