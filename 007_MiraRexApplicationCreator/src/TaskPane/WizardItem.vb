Imports MiraRex.ApplicationCreator.Wizards

Namespace TaskPane
    ''' <summary>
    ''' <para>Represents an item which opens a wizard (usually an ad hoc query wizard)
    ''' when executed.</para>
    ''' </summary>
    ''' <remarks></remarks>
    Public Class WizardItem
        Inherits LinkItemBase

        Private myCreator As WizardCreator

        Public Sub New(ByVal name As String, ByVal creator As WizardCreator)
            MyBase.New(name)
            If creator Is Nothing Then Throw New ArgumentNullException("creator")
            myCreator = creator
            [FriendlyName] = myCreator.Invoke.Title
        End Sub

        Public Sub New(ByVal name As String, ByVal description As String, ByVal creator As WizardCreator)
            Me.New(name, creator)
            Me.Description = description
        End Sub

        Public Function CreateWizard() As WizardBase
            Return myCreator.Invoke
        End Function
    End Class
End Namespace
