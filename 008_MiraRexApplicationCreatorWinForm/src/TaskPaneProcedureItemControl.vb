Imports MiraRex.ApplicationCreator.TaskPane

''' <summary>
''' Base class for open procedure item controls.
''' </summary>
Partial Public Class TaskPaneProcedureItemControl
    Inherits TaskPaneLinkItemControlBase

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub TaskPaneProcedureItemControl_TaskPaneLinkItemClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.TaskPaneLinkItemClicked
        ' Requires a ProcedureItem and a completer. Otherwise the cast or the call fails.
        Me.ApplicationCompleter.InvokeProcedure(CType(Me.TaskPaneItem, ProcedureItem).Procedure)
    End Sub

    Public Overrides Function CreateTaskPaneControls(ByVal factory As TaskPaneControlFactory) As Boolean
        If MyBase.CreateTaskPaneControls(factory) Then

            ' An icon from the item's hint is kept. A default is only chosen when none was found,
            ' with reports getting their own icon.
            If Me.Icon Is Nothing Then
                If CType(Me.TaskPaneItem, ProcedureItem).Procedure.Usage = ProcedureUsage.Report Then
                    Me.Icon = My.Resources.DefaultReportTaskPaneIcon.ToBitmap()
                Else
                    Me.Icon = My.Resources.DefaultProcedureTaskPaneIcon.ToBitmap()
                End If
            End If

            Return True
        Else
            Return False
        End If
    End Function


End Class
