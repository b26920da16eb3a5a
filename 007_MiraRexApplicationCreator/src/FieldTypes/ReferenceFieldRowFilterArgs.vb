' Bundles the transaction and the reference field handed to an IReferenceFieldRowFilter when it
' computes allowed keys. The field is required, while the transaction is stored unchecked and may
' be Nothing.
Namespace FieldTypes
Public Class ReferenceFieldRowFilterArgs
	Public Sub New( _
					  ByVal transaction As IDbTransaction, _
					  ByVal field As ReferenceField)

		If field Is Nothing Then Throw New ArgumentNullException("field")

		myTransaction = transaction
		myField = field
	End Sub


#Region "Transaction"
	Private myTransaction As IDbTransaction


	Public ReadOnly Property Transaction() As IDbTransaction
		Get
			Return myTransaction
		End Get
	End Property
#End Region


#Region "Field"
	Private myField As ReferenceField


	Public ReadOnly Property Field() As ReferenceField
		Get
			Return myField
		End Get
	End Property
#End Region
End Class
End Namespace
