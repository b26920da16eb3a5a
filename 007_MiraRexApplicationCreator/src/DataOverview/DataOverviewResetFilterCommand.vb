' Reset command that can always run and clears the filter values of the definition. With a UI
' connector it leaves out the given fields, reloads the data once and focuses the first filter
' field.
Imports MiraRex.Utilities

Namespace DataOverview
Public Class DataOverviewResetFilterCommand

    Inherits DataOverviewCommandBase


    ''' <summary>
    ''' Used only when a UI connector is present. Without one, every filter field is reset.
    ''' </summary>
    Private ReadOnly myFilterFieldsToSkip() As Field

    Public Const DefaultName As String = "Reset"

    Public Sub New(ByVal ParamArray filterFieldsToSkip() As Field)
        MyBase.New(DefaultName, False)
        Me.FriendlyName = "Zurücksetzen"
        Me.Description = "Leert die Filterfelder"
        Me.myFilterFieldsToSkip = filterFieldsToSkip
    End Sub

    Public Overrides Function CanExecute(ByVal args As DataOverviewCommandArgs) As Boolean
        Return True
    End Function

    Public Overrides Sub Execute(ByVal args As DataOverviewCommandArgs)
        If args.UserInterfaceConnector Is Nothing Then
            args.Definition.FilterFields.ResetValues()
        Else
            With args.UserInterfaceConnector
                ' Reloading is switched off while the values reset. Finally switches it back on
                ' even if resetting throws, and a single ReloadData call follows.
                .ReloadDataEnabled = False
                Try
                    args.Definition.FilterFields.ResetValues(Me.myFilterFieldsToSkip)
                Finally
                    .ReloadDataEnabled = True
                End Try
                .ReloadData(True, True)
                .SetFocusToFirstFilterField()
            End With
        End If
    End Sub

End Class
End Namespace
