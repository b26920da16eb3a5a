Imports System.Windows.Forms
Imports System.Diagnostics.CodeAnalysis

''' <summary>
''' Creates controls for the items in a task pane.
''' </summary>
Public Class TaskPaneItemBaseCollectionControl

    Private myApplicationCompleter As ApplicationCompleter
    Private myTaskPaneItems As New TaskPane.ItemBaseCollection


    ''' <summary>
    ''' New instance.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Keeps the inner column panel sizing the same way as this control, so switching AutoSize on
    ''' lets the control grow to fit its rows.
    ''' </summary>
    Private Sub TaskPaneItemBaseCollectionControl_AutoSizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.AutoSizeChanged
        CColumnFlowLayoutPanel.AutoSize = Me.AutoSize
    End Sub


    ''' <summary>
    ''' Basis für Applikationsmethoden und Funktionen.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public Property ApplicationCompleter() As ApplicationCompleter
        Get
            Return Me.myApplicationCompleter
        End Get
        Set(ByVal value As ApplicationCompleter)
            Me.myApplicationCompleter = value
        End Set
    End Property

    ''' <summary>
    ''' Liste der zu erzeugenden Steuerelemente.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property TaskPaneItems() As TaskPane.ItemBaseCollection
        Get
            Return Me.myTaskPaneItems
        End Get
    End Property

    ''' <summary>
    ''' Erzeugt die Oberflächenelemente in der Oberfläche.
    ''' </summary>
    ''' <param name="factory"></param>
    ''' <returns></returns>
    ''' <exception cref="ArgumentNullException">factory ist nothing.</exception>
    <SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
    Public Function CreateControls(ByVal factory As TaskPaneControlFactory) As Boolean

        If factory Is Nothing Then Throw New ArgumentNullException("factory")

        ' Each call rebuilds the layout, so row panels from an earlier call are removed first.
        For idx As Integer = Me.CColumnFlowLayoutPanel.Controls.Count - 1 To 0 Step -1
            Me.CColumnFlowLayoutPanel.Controls(idx).Dispose()
        Next
        Me.CColumnFlowLayoutPanel.Controls.Clear()

        Dim itemsCreated As Integer, lastFlowLayoutPanel As FlowLayoutPanel = Nothing

        For Each i In Me.TaskPaneItems

            itemsCreated += 1

            ' A flow break starts a new row. The row panel is only made when a control is actually
            ' produced, so several breaks in a row, or breaks before items that are not offered,
            ' never add an empty row.
            If i.FlowBreak Then lastFlowLayoutPanel = Nothing

            If i.MayOffer Then

                Dim ctl = factory.CreateControl(i)

                If ctl IsNot Nothing Then

                    If lastFlowLayoutPanel Is Nothing Then
                        lastFlowLayoutPanel = New FlowLayoutPanel()
                        lastFlowLayoutPanel.FlowDirection = FlowDirection.LeftToRight
                        lastFlowLayoutPanel.AutoSize = True
                        lastFlowLayoutPanel.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowOnly
                        Me.CColumnFlowLayoutPanel.Controls.Add(lastFlowLayoutPanel)
                    End If

                    ' The factory's control must implement ITaskPaneItemControl, or this cast
                    ' throws. The completer is set before the item, and the base control throws on
                    ' a Nothing completer.
                    With CType(ctl, ITaskPaneItemControl)
                        .ApplicationCompleter = Me.ApplicationCompleter
                        .TaskPaneItem = i
                        ' A control is only added when it reports success. The row panel already
                        ' exists by then, so a row can end up holding no controls.
                        If .CreateTaskPaneControls(factory) Then lastFlowLayoutPanel.Controls.Add(ctl) Else ctl.Dispose()
                    End With

                End If

            End If
        Next

        ' This counts row panels, not item controls.
        Return Me.CColumnFlowLayoutPanel.Controls.Count > 0

    End Function

End Class
