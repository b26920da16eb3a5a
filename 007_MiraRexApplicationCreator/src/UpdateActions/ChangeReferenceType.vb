Imports MiraRex.ApplicationCreator.FieldTypes

Namespace UpdateActions
' ReSharper disable RedundantNameQualifier
	Partial Public Class ChangeReferenceType
		Inherits RecursiveUpdateActionBase
	End Class
' ReSharper restore RedundantNameQualifier
End Namespace
