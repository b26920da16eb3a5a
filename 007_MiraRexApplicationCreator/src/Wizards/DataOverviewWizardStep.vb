' Wraps a data overview definition as a wizard step, taking its friendly name and description and
' holding initial filter values. It has no data source of its own. To learn the current selection,
' it raises GetData with empty arguments and reads back what a handler filled in. CommitStep uses
' that selection when CommitWithSelectedRowOnly is set: the step commits only if a row is
' selected, and otherwise it reports an error.
Imports MiraRex.ApplicationCreator.DataOverview

Namespace Wizards
Public Class DataOverviewWizardStep
    Inherits WizardStepBase

    '''---------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' The Definition
    ''' </summary>
    '''---------------------------------------------------------------------------------------------------
    Private ReadOnly myDefinition As DataOverviewDefinitionBase

    '''---------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' The Initial Filter Values
    ''' </summary>
    '''---------------------------------------------------------------------------------------------------
    Private ReadOnly myInitialFilterFieldValues As IdentifierNameValuePairCollection

    Public Event GetData As EventHandler(Of DataOverviewWizardStepGetDataEventArgs)

    ''' <summary>
    ''' Raises GetData synchronously, so handlers must fill e before RaiseEvent returns. A null
    ''' argument is rejected rather than passed on to handlers.
    ''' </summary>
    Protected Sub OnGetData(e As DataOverviewWizardStepGetDataEventArgs)
        If e Is Nothing Then Throw New ArgumentNullException("e")
        RaiseEvent GetData(Me, e)
    End Sub

    ''' <summary>
    ''' With no filter values supplied, a new collection is created here, so
    ''' InitialFilterFieldValues is never Nothing under either constructor.
    ''' </summary>
    Sub New(name As String, definition As DataOverviewDefinitionBase)
        MyBase.New(name)
        Me.ShowCommands = False
        If definition Is Nothing Then Throw New ArgumentNullException("definition")
        Me.myDefinition = definition
        ' Friendly name and description are read from the definition once, at construction. Later
        ' changes to the definition's values do not reach this step.
        Me.FriendlyName = Me.Definition.FriendlyName
        Me.Description = Me.Definition.Description
        '
        ' Assign initial filter values.
        '
        Me.myInitialFilterFieldValues = New IdentifierNameValuePairCollection(True)
    End Sub

    ''' <summary>
    ''' The caller's collection is stored by reference, so changes the caller makes to it later are
    ''' visible through InitialFilterFieldValues.
    ''' </summary>
    Sub New(name As String, definition As DataOverviewDefinitionBase, initialFilterFieldValues As IdentifierNameValuePairCollection)
        MyBase.New(name)
        Me.ShowCommands = False
        If definition Is Nothing Then Throw New ArgumentNullException("definition")
        If initialFilterFieldValues Is Nothing Then Throw New ArgumentNullException("initialFilterFieldValues")
        Me.myDefinition = definition
        Me.FriendlyName = Me.Definition.FriendlyName
        Me.Description = Me.Definition.Description
        '
        ' Assign initial filter values.
        '
        Me.myInitialFilterFieldValues = initialFilterFieldValues
    End Sub

    '''---------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Gets or sets a value indicating whether [commit with selected row only].
    ''' </summary>
    '''---------------------------------------------------------------------------------------------------
    Public Property CommitWithSelectedRowOnly As Boolean

    '''---------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Gets or sets a value indicating whether [show commands].
    ''' </summary>
    '''---------------------------------------------------------------------------------------------------
    Public Property ShowCommands As Boolean

    '''---------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' The Definition
    ''' </summary>
    '''---------------------------------------------------------------------------------------------------
    Public ReadOnly Property Definition As DataOverviewDefinitionBase
        Get
            Return Me.myDefinition
        End Get
    End Property

    '''---------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' The Initial Filter Values
    ''' </summary>
    '''---------------------------------------------------------------------------------------------------
    Public ReadOnly Property InitialFilterFieldValues As IdentifierNameValuePairCollection
        Get
            Return Me.myInitialFilterFieldValues
        End Get
    End Property

    ''' <summary>
    ''' Each call builds fresh arguments and raises GetData. If no handler is attached,
    ''' LastSelectedCommandArgs comes back as Nothing.
    ''' </summary>
    Protected Function GetCurrentData() As DataOverviewWizardStepGetDataEventArgs
        Dim args As DataOverviewWizardStepGetDataEventArgs
        args = New DataOverviewWizardStepGetDataEventArgs()
        OnGetData(args)
        Return args
    End Function

    ''' <summary>
    ''' Outcomes: if the base commit fails, the result is False. If the flag is off, the result is
    ''' True. If the flag is on and a row is selected, the result is True. Otherwise an error
    ''' message is shown and the result is False.
    ''' </summary>
    Public Overrides Function CommitStep() As Boolean
        If MyBase.CommitStep() = True Then
            If Me.CommitWithSelectedRowOnly = True Then
                Dim args As DataOverviewCommandArgs
                '
                ' Now, check if a row is selected.
                '
                args = Me.GetCurrentData().LastSelectedCommandArgs
                ' Both the command args and their UnformattedRow must be set. A missing GetData
                ' handler therefore also ends in the error message.
                If args Is Nothing = False AndAlso args.UnformattedRow Is Nothing = False Then
                    Return True
                Else
                    Me.DisplayErrorMessage("Sie müssen bitte einen Datensatz wählen.")
                End If

            Else
                Return True
            End If
        End If
        Return False
    End Function
End Class
End Namespace
