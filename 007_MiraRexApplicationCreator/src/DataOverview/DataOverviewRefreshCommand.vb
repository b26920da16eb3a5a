' Refresh command that can always run. With a UI connector it reloads the data and moves focus to
' the first filter field.
Imports MiraRex.Utilities

Namespace DataOverview
Public Class DataOverviewRefreshCommand

    Inherits DataOverviewCommandBase


    Public Const DefaultName As String = "Refresh"

    Public Sub New()
        MyBase.New(DefaultName, False)
        Me.FriendlyName = "Aktualisieren"
        Me.Description = "Aktualisiert die Suchergebnisse"
    End Sub

    Public Overrides Function CanExecute(ByVal args As DataOverviewCommandArgs) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Does nothing without a connector, whereas the reset command still clears the filters in that
    ''' case.
    ''' </summary>
    Public Overrides Sub Execute(ByVal args As DataOverviewCommandArgs)
        If args.UserInterfaceConnector IsNot Nothing Then
            args.UserInterfaceConnector.ReloadData(True, False)
            args.UserInterfaceConnector.SetFocusToFirstFilterField()
        End If
    End Sub

End Class
End Namespace
