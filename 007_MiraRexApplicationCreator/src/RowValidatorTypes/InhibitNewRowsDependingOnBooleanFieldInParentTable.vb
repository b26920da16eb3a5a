' Blocks choosing a parent row whose boolean flag has a given value. By default only added rows
' are checked; the longer constructor can also, or instead, cover modified rows. CheckRow reads
' the reference, fetches the parent row through the row cache and compares its flag with
' TrueMeansInhibitNewRows. It then writes a German message with the flag formatted for display.
Imports System.Globalization
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowValidatorTypes
	Public Class InhibitNewRowsDependingOnBooleanFieldInParentTable
		Inherits RowValidatorBase

		Private _ParentReference As ReferenceField
		Public ReadOnly Property ParentReference() As ReferenceField
			Get
				Return _ParentReference
			End Get
		End Property

		Private _ParentBooleanField As BooleanField
		Public ReadOnly Property ParentBooleanField() As BooleanField
			Get
				Return _ParentBooleanField
			End Get
		End Property

		Private _TrueMeansInhibitNewRows As Boolean
		Public ReadOnly Property TrueMeansInhibitNewRows() As Boolean
			Get
				Return _TrueMeansInhibitNewRows
			End Get
		End Property

		Private _CheckNewRows As Boolean
		Public ReadOnly Property CheckNewRows() As Boolean
			Get
				Return _CheckNewRows
			End Get
		End Property

		Private _CheckModifiedRows As Boolean
		Public ReadOnly Property CheckModifiedRows() As Boolean
			Get
				Return _CheckModifiedRows
			End Get
		End Property

		Public Sub New(ByVal action As RowValidatorAction, ByVal parentReference As ReferenceField, ByVal parentBooleanField As BooleanField, ByVal trueMeansInhibitNewRows As Boolean)
			MyBase.New(action)

			If parentReference Is Nothing Then Throw New ArgumentNullException("parentReference")
			If parentBooleanField Is Nothing Then Throw New ArgumentNullException("parentBooleanField")
			' The reference must point to the table that holds the boolean, because CheckRow looks
			' up the flag in the referenced row.
			If parentReference.MasterTable IsNot parentBooleanField.Parent Then Throw New ArgumentException("parentReference must reference the table of parentBooleanField.")

			_ParentReference = parentReference
			_ParentBooleanField = parentBooleanField
			_TrueMeansInhibitNewRows = trueMeansInhibitNewRows
			' The short constructor checks added rows only.
			_CheckNewRows = True
			_CheckModifiedRows = False
		End Sub

		Public Sub New(ByVal action As RowValidatorAction, ByVal parentReference As ReferenceField, ByVal parentBooleanField As BooleanField, ByVal trueMeansInhibitNewRows As Boolean, ByVal checkNewRows As Boolean, ByVal checkModifiedRows As Boolean)
			MyBase.New(action)

			If parentReference Is Nothing Then Throw New ArgumentNullException("parentReference")
			If parentBooleanField Is Nothing Then Throw New ArgumentNullException("parentBooleanField")
			If parentReference.MasterTable IsNot parentBooleanField.Parent Then Throw New ArgumentException("parentReference must reference the table of parentBooleanField.")
			' With both flags off, CheckRow could never fire, so that combination is refused.
			If Not (checkNewRows Or checkModifiedRows) Then Throw New ArgumentException("checkNewRows or checkModifiedRows must be active.")

			_ParentReference = parentReference
			_ParentBooleanField = parentBooleanField
			_TrueMeansInhibitNewRows = trueMeansInhibitNewRows
			_CheckNewRows = checkNewRows
			_CheckModifiedRows = checkModifiedRows
		End Sub

		Public Overrides Sub CheckRow(ByVal args As CheckRowArgs)
			' Rows in any other state, such as unchanged or deleted, are never checked.
			If (Me.CheckNewRows AndAlso args.Row.RowState = DataRowState.Added) OrElse (Me.CheckModifiedRows AndAlso args.Row.RowState = DataRowState.Modified) Then

				Dim parentId As Object = args.Row(Me.ParentReference.Name)
				' An empty reference means no parent was chosen, so nothing is checked.
				If Not Convert.IsDBNull(parentId) Then

					' The reference value is used as a Guid key into the cached parent table.
					Dim parentBooleanValue As Boolean = CBool(args.RowCache.GetRow(Me.ParentReference.MasterTable, CType(parentId, Guid))(Me.ParentBooleanField.Name))
					' With TrueMeansInhibitNewRows True, a parent whose flag is True is rejected
					' and one whose flag is False is allowed; with False it is the other way
					' round.
					If parentBooleanValue = Me.TrueMeansInhibitNewRows Then
						args.ErrorMessage = String.Format(CultureInfo.CurrentCulture, "Sie können im Feld '{0}' keinen Datensatz angeben, bei dem '{1}' aus '{2}' auf {3} eingestellt ist.", Me.ParentReference.FriendlyName, Me.ParentBooleanField.FriendlyName, Me.ParentBooleanField.Parent.FriendlyName, Me.ParentBooleanField.FormatValue(args.Transaction, parentBooleanValue))
					End If
				End If
			End If
		End Sub

	End Class
End Namespace
