' Supplies a wizard step for adding and removing reference values. It exposes the table the
' reference points to by casting the step's template back to ReferenceField.
Option Infer On 

Imports MiraRex.ApplicationCreator.FieldTypes
Namespace Wizards
    Public Class AddRemoveLargeReferenceValuesWizardStep
        Inherits AddRemoveValuesWizardStep

        Public Sub New(ByVal name As String, ByVal template As ReferenceField)
            MyBase.New(name, template)
        End Sub

        ReadOnly Property Table As Table
            Get
                Return CType(Me.Template, ReferenceField).MasterTable
            End Get
        End Property

    End Class
End Namespace
