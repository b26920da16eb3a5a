' Hint for a ReferenceField that carries the IPrimaryKeySearcher used to obtain primary keys. The
' searcher is required at construction and refused when Nothing. It cannot be replaced afterwards,
' since the property is read-only.
Option Explicit On 
Option Strict On

Imports MiraRex.ApplicationCreator.FieldTypes

Namespace Hints
Public Class ReferenceFieldPrimaryKeyGetterHint
	Inherits HintBase

#Region "Construction"
	Public Sub New(ByVal primaryKeySearcher As IPrimaryKeySearcher)
		If primaryKeySearcher Is Nothing Then _
			Throw New ArgumentNullException("primaryKeySearcher")
		myPrimaryKeySearcher = primaryKeySearcher
	End Sub
#End Region

	Public Overrides Function IsApplicableToType(ByVal targetParent As IHintable) As Boolean
		Return TypeOf targetParent Is ReferenceField
	End Function

	Private myPrimaryKeySearcher As IPrimaryKeySearcher
	Public ReadOnly Property PrimaryKeySearcher() As IPrimaryKeySearcher
		Get
			Return myPrimaryKeySearcher
		End Get
	End Property

End Class
End Namespace
