' Holds a wizard's steps as a named collection owned by the parent wizard. It adds type-filtered
' lookups that walk the steps in collection order and keep those that cast to the requested class
' or interface.
Imports System
Imports MiraRex.Utilities.Collections

Namespace Wizards

    Public Class WizardStepBaseCollection
        Inherits NamedObjectCollection(Of WizardBase, WizardStepBase)

        Public Sub New(ByVal checkChanges As Boolean, ByVal parent As WizardBase)
            MyBase.New(checkChanges, parent)
        End Sub

        ''' <summary>
        ''' Returns Nothing when no step matches. When several steps match, the earliest one in
        ''' collection order is returned.
        ''' </summary>
        Public Function GetFirstStep(Of T As Class)() As T
            For Each s As WizardStepBase In Me
                Dim castS As T = TryCast(s, T)
                If castS IsNot Nothing Then Return castS
            Next s
            Return Nothing
        End Function 'GetFirstStep

        Public Function GetAllSteps(Of T As Class)() As UniqueReferenceItemsCollection(Of T)
            Dim retVal As New UniqueReferenceItemsCollection(Of T)()
            For Each s As WizardStepBase In Me
                Dim castS As T = TryCast(s, T)
                If castS IsNot Nothing Then retVal.Add(castS)
            Next s
            Return retVal
        End Function 'GetAllSteps

    End Class 'WizardStepBaseCollection

End Namespace
