' A values-list wizard step built on a reference field template, exposing the table that reference
' points at.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace Wizards
' ReSharper disable RedundantNameQualifier

	Public Class AddRemoveLargeReferenceValuesWizardStep
		Inherits AddRemoveValuesWizardStep

#Region "Constructors"
		Public Sub New(ByVal name As String, ByVal template As ReferenceField)
			MyBase.New(name, template)
		End Sub
#End Region
#Region "Public Properties"
		Public ReadOnly Property Table As Table
			Get
				' The cast relies on the template being the ReferenceField given to the
				' constructor.
				Return DirectCast(Me.Template, ReferenceField).MasterTable
			End Get
		End Property
#End Region
	End Class
' ReSharper restore RedundantNameQualifier
End Namespace
