Imports MiraRex.ApplicationCreator.DataOverview

Namespace DataOverviewCommands

    ''' <summary>
    ''' Copies whatever the user interface has marked. The data overview's selected row is not
    ''' consulted.
    ''' </summary>
    Public Class CopySelectedResults
        Inherits DataOverviewCommandBase

        ''' <summary>
        ''' Initializes a new instance of the <see cref="CopySelectedResults"/> class.
        ''' </summary>
        Public Sub New()
            MyBase.New("CopySelectedResults", False)
            Me.FriendlyName = "Kopieren"
            Me.Description = "Kopiert die markierten Daten in die Zwischenablage"
        End Sub

        ''' <summary>
        ''' Determines whether this command can execute with the selected items in the provided <see cref="DataOverviewCommandArgs"/>. 
        ''' </summary>
        ''' <param name="args">The <see cref="DataOverviewCommandArgs"/> to evaluate.</param>
        ''' <returns>True if the command can execute, False otherwise.</returns>
        Public Overrides Function CanExecute(args As DataOverviewCommandArgs) As Boolean
            ' Availability is decided entirely by the user interface connector.
            Return args.UserInterfaceConnector.CanCopyToClipboard
        End Function

        ''' <summary>
        ''' Executes the command with the selected items in the provided <see cref="DataOverviewCommandArgs"/>.
        ''' </summary>
        ''' <param name="args">The <see cref="DataOverviewCommandArgs"/> to execute with.</param>
        Public Overrides Sub Execute(args As DataOverviewCommandArgs)
            ' Checked again because Execute may be called without a prior CanExecute. In that case
            ' nothing is copied.
            If args.UserInterfaceConnector.CanCopyToClipboard Then
                args.UserInterfaceConnector.CopyDataToClipboard()
            End If
        End Sub

    End Class

End Namespace
