' Asks for one file name through a single FileNameField added to the step's Data, then hands
' control to a step built by a factory the caller supplies. The file name is read back from the
' stored field value. The next step is created by invoking the factory whenever GetNextStep is
' called.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace Wizards
Public Class FileNameWizardStep
    Inherits FieldValuePairWizardStep

    Public Sub New(name As String, friendlyName As String, description As String, fileType As String, _
         friendlyFileType As String, nextStepCreator As Func(Of WizardStepBase))
        MyBase.New(name)
        If friendlyName Is Nothing Then Throw New ArgumentNullException("friendlyName")
        If description Is Nothing Then Throw New ArgumentNullException("description")
        ' fileType and friendlyFileType must be non-empty, while friendlyName and description only
        ' need to be non-Nothing.
        If String.IsNullOrEmpty(fileType) = True Then Throw New ArgumentNullException("fileType")
        If String.IsNullOrEmpty(friendlyFileType) = True Then Throw New ArgumentNullException("friendlyFileType")
        If nextStepCreator Is Nothing Then Throw New ArgumentNullException("nextStepCreator")
        ' An empty friendlyName leaves whatever FriendlyName the base step already has.
        If friendlyName.Length > 0 Then Me.FriendlyName = friendlyName
        Me.Description = description
        myFileNameField = New FileNameField("FileName", False, fileType, friendlyFileType, True)
        myFileNameField.FriendlyName = "Dateiname"
        ' The field must be in Data, because FileName reads its value back through this same field
        ' instance.
        Me.Data.Add(myFileNameField)
        myNextStepCreator = nextStepCreator
        ' Forward navigation is enabled from the start, and nothing in this class changes it
        ' later.
        Me.CanGoForward = True
    End Sub

    '''---------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' The File Name Field
    ''' </summary>
    '''---------------------------------------------------------------------------------------------------
    Private ReadOnly myFileNameField As FileNameField

    '''---------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' The File Name Field
    ''' </summary>
    '''---------------------------------------------------------------------------------------------------
    Protected ReadOnly Property FileNameField As FileNameField
        Get
            Return Me.myFileNameField
        End Get
    End Property

    Private myNextStepCreator As Func(Of WizardStepBase)

    '''---------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' The Filename
    ''' </summary>
    '''---------------------------------------------------------------------------------------------------
    Public ReadOnly Property FileName As String
        Get
            ' Reads the value held for the constructor's field, typed as String, with Nothing
            ' passed as the second argument.
            Return Me.FieldValueTyped(Of String)(myFileNameField, Nothing)
        End Get
    End Property

    '''---------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' We know the next step after the filename has been selected
    ''' </summary>
    '''---------------------------------------------------------------------------------------------------
    Public Overrides Function GetNextStep() As WizardStepBase
        ' The factory runs on every call, so repeated calls can yield different step instances.
        ' Any exception it throws reaches the caller.
        Return Me.myNextStepCreator.Invoke()
    End Function
End Class
End Namespace
