' An abstract GuidField base that only passes name and nullability through.
Namespace FieldTypes
	Public MustInherit Class TableGuidFieldBase
		Inherits GuidField

		Protected Sub New(ByVal name As String, ByVal isNullable As Boolean)
			MyBase.New(name, isNullable)
		End Sub
	End Class
End Namespace
