' Shows a wizard step's graph in an MSAGL viewer and connects the viewer and buttons to that step.
' The WizardStep setter is the entry point: it takes a GraphWizardStepBase, builds the
' description, legend labels and one button per graph command, and hands the step's graph to the
' viewer. Clicks, double-clicks and hovering over the viewer go back to the step as the Node under
' the cursor. The step's GraphChanged and NodeFormatChanged events redraw the viewer. The toolbar
' offers zoom, fit to height or width, and copy to the clipboard.
Imports System.Windows.Forms
Imports Microsoft.Msagl.Core.Geometry.Curves
Imports Microsoft.Msagl.Drawing
Imports Microsoft.Msagl.GraphViewerGdi
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.WinForms.StandardForms

Public Class GraphWizardStepControl

    ''' <summary>
    ''' The override has no body; the control's setup happens in the WizardStep setter.
    ''' </summary>
    Public Overrides Sub CompleteInitialization()

    End Sub

    ''' <summary>
    ''' Set only through the WizardStep setter; it is declared WithEvents so the GraphChanged and
    ''' NodeFormatChanged handlers below receive its events.
    ''' </summary>
    Private WithEvents myWizardStep As GraphWizardStepBase
    ''' <summary>
    ''' Filled by the WizardStep setter so CommandEnabledChangedHandler can find the button that
    ''' belongs to the command raising the event.
    ''' </summary>
    Private myButtonsByCommand As New Dictionary(Of IGraphWizardStepCommand, Button)

    ''' <summary>
    ''' Returns Nothing when there is no graph or when the cursor is over an edge or empty space, so
    ''' the step's Notify methods can receive Nothing.
    ''' </summary>
    Private Function GetNodeUnderMouseCursor() As Node
        If CtlGraphViewer.Graph Is Nothing Then Return Nothing
        Dim dNode As DNode = TryCast(CtlGraphViewer.ObjectUnderMouseCursor, DNode)
        If dNode Is Nothing Then Return Nothing
        Return dNode.Node
    End Function

    ''' <summary>
    ''' Searches the viewer's drawn entities in order, matching by reference to the given Node;
    ''' returns Nothing if that node has no DNode.
    ''' </summary>
    Private Function GetDNodeFromNode(ByVal node As Node) As DNode

        Return (From entity In CtlGraphViewer.Entities Select dNode = TryCast(entity, DNode) Where dNode IsNot Nothing AndAlso dNode.Node Is node).FirstOrDefault

    End Function

    Private Sub CopyToBitmap()

        ' Both checks are needed because the bitmap takes its size from the laid-out graph,
        ' converted to whole pixels with CInt.
        If CtlGraphViewer.Graph IsNot Nothing AndAlso CtlGraphViewer.GraphWithLayout IsNot Nothing Then

            ' The Finally block below puts the cursor back even if rendering or the clipboard call
            ' throws.
            Me.Cursor = Cursors.WaitCursor

            Try

                Using image As System.Drawing.Bitmap = New System.Drawing.Bitmap(CInt(CtlGraphViewer.GraphWithLayout.Width), CInt(CtlGraphViewer.GraphWithLayout.Height), System.Drawing.Imaging.PixelFormat.Format24bppRgb)

                    Using graphic As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(image)
                        graphic.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality
                        graphic.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
                        graphic.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighQuality
                        graphic.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality

                        Dim renderer As GraphRenderer = New GraphRenderer(CtlGraphViewer.Graph)
                        renderer.Render(graphic, 0, 0, image.Width, image.Height)
                        renderer.Render(image)

                        My.Computer.Clipboard.SetImage(image)

                    End Using

                End Using

            Finally

                Me.Cursor = Cursors.Default

            End Try

        End If

    End Sub

    Private Sub ResetTransformation()

        ' workaround for a bug in the msagl library
        ' the line
        ' Transform = currentLayoutMethod == LayoutMethod.UseSettingsOfTheGraph ? Graph.GeometryGraph.Transform : rightToLeftTransformation * bottomTotTopTransformation;
        ' in CalculateLayout in GViewer.cs is faulty.
        ' the fix would be to change it to Graph != null &&... but who changed the sources?
        ' as a workaround we set Transform to null
        CtlGraphViewer.Transform = Nothing

    End Sub

    ''' <summary>
    ''' Zooms so the graph fills the panel's height, assuming the viewer fits the graph to the
    ''' panel's width at a zoom of 1.
    ''' </summary>
    Private Sub ScaleToHeight()

        ' Both tested values are divisors in the scale formula below, so a zero would give a
        ' division by zero.
        If CtlGraphViewer.DrawingPanel.Width > 0 AndAlso CtlGraphViewer.GraphHeight > 0 Then

            ResetTransformation()

            ' Example: a panel 200 wide and 400 high with a 100 by 100 graph gives
            ' 400*100/(200*100) = 2.
            Dim scale As Double = (CtlGraphViewer.DrawingPanel.Height * CtlGraphViewer.GraphWidth) / (CtlGraphViewer.DrawingPanel.Width * CtlGraphViewer.GraphHeight)

            ' Ratios below 1 are raised to 1, so this button never zooms out past the default
            ' view.
            If scale < 1 Then
                CtlGraphViewer.ZoomF = 1
            Else
                CtlGraphViewer.ZoomF = scale
            End If

        End If

    End Sub

    Private Sub ScaleToWidth()

        If CtlGraphViewer.DrawingPanel.Height > 0 AndAlso CtlGraphViewer.GraphWidth > 0 Then

            ResetTransformation()

            ' Example: a panel 400 wide and 200 high with a 100 by 100 graph gives
            ' 400*100/(200*100) = 2, so ZoomF becomes 2.
            Dim scale As Double = (CtlGraphViewer.DrawingPanel.Width * CtlGraphViewer.GraphHeight) / (CtlGraphViewer.DrawingPanel.Height * CtlGraphViewer.GraphWidth)

            If scale < 1 Then
                CtlGraphViewer.ZoomF = 1
            Else
                CtlGraphViewer.ZoomF = scale
            End If

        End If

    End Sub

    ''' <summary>
    ''' Copies all four components, alpha included, so legend labels and buttons use the graph's
    ''' fill colors exactly.
    ''' </summary>
    Private Shared Function ColorFromMsaglColor(ByVal msaglColor As Microsoft.Msagl.Drawing.Color) As System.Drawing.Color
        Return System.Drawing.Color.FromArgb(msaglColor.A, msaglColor.R, msaglColor.G, msaglColor.B)
    End Function

    ''' <summary>
    ''' The sender's Tag holds the command that the WizardStep setter stored on the button. A
    ''' command that is disabled at click time is not executed.
    ''' </summary>
    Private Sub ButtonClickedHandler(ByVal sender As Object, ByVal e As EventArgs)

        Dim args As GraphWizardStepCommandExecutionArgs = New GraphWizardStepCommandExecutionArgs(myWizardStep)
        Dim command As IGraphWizardStepCommand = DirectCast(DirectCast(sender, Button).Tag, IGraphWizardStepCommand)
        If command.Enabled Then
            command.Execute(args)
        End If
        command = Nothing

    End Sub

    ''' <summary>
    ''' Forwards the node under the cursor, or Nothing when the click misses every node.
    ''' </summary>
    Private Sub CtlGraphViewer_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CtlGraphViewer.Click
        If CtlGraphViewer.Graph IsNot Nothing Then
            myWizardStep.NotifyNodeClicked(GetNodeUnderMouseCursor)
        End If
    End Sub

    Private Sub CtlGraphViewer_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles CtlGraphViewer.DoubleClick
        If CtlGraphViewer.Graph IsNot Nothing Then
            myWizardStep.NotifyNodeDoubleClicked(GetNodeUnderMouseCursor)
        End If
    End Sub

    ''' <summary>
    ''' Fires on every change of the hovered object, so the step is also told, with Nothing, when
    ''' the cursor leaves a node.
    ''' </summary>
    Private Sub CtlGraphViewer_ObjectUnderMouseCursorChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CtlGraphViewer.ObjectUnderMouseCursorChanged
        If CtlGraphViewer.Graph IsNot Nothing Then
            myWizardStep.NotifyNodeHovered(GetNodeUnderMouseCursor)
        End If
    End Sub

    ''' <summary>
    ''' The dictionary lookup expects the sender to be a command registered in the WizardStep
    ''' setter; any other sender makes the indexer throw.
    ''' </summary>
    Private Sub CommandEnabledChangedHandler(ByVal sender As Object, ByVal e As EventArgs)

        Dim graphWizardStepCommand As IGraphWizardStepCommand = DirectCast(sender, IGraphWizardStepCommand)
        Me.myButtonsByCommand(graphWizardStepCommand).Enabled = graphWizardStepCommand.Enabled

    End Sub

    ''' <summary>
    ''' Keeps the viewer in step when the wizard step swaps in a new graph.
    ''' </summary>
    Private Sub myWizardStep_GraphChanged(ByVal sender As Object, ByVal e As EventArgs) Handles myWizardStep.GraphChanged
        Me.CtlGraphViewer.Graph = Me.myWizardStep.Graph
    End Sub

    ''' <summary>
    ''' Removes the EnabledChanged handlers added in the setter so the commands stop calling into
    ''' this control. RemoveHandler with AddressOf matches the delegate that was added.
    ''' </summary>
    Private Sub GraphWizardStepControl_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        For Each graphCommand In Me.myWizardStep.GraphCommands
            RemoveHandler graphCommand.EnabledChanged, New EventHandler(AddressOf CommandEnabledChangedHandler)
        Next
    End Sub

    ''' <summary>
    ''' Repaints only the changed node's drawn object instead of the whole graph; nodes with no
    ''' DNode are skipped.
    ''' </summary>
    Private Sub myWizardStep_NodeFormatChanged(ByVal sender As Object, ByVal e As GraphWizardStepMandatoryNodeEventArgs) Handles myWizardStep.NodeFormatChanged

        If CtlGraphViewer.Graph IsNot Nothing Then
            Dim dNode As DNode = Me.GetDNodeFromNode(e.Node)
            If dNode IsNot Nothing Then
                Me.CtlGraphViewer.Invalidate(dNode)
            End If
        End If

    End Sub

    Private Sub CtlCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CtlCopy.Click
        Me.CopyToBitmap()
    End Sub

    Private Sub CtlZoomIn_Click(sender As Object, e As EventArgs) Handles CtlZoomIn.Click
        If CtlGraphViewer.Graph IsNot Nothing Then
            CtlGraphViewer.ZoomInPressed()
        End If
    End Sub

    Private Sub CtlZoomOut_Click(sender As Object, e As EventArgs) Handles CtlZoomOut.Click
        If CtlGraphViewer.Graph IsNot Nothing Then
            CtlGraphViewer.ZoomOutPressed()
        End If
    End Sub

    Private Sub CtlScaleToHeight_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CtlScaleToHeight.Click
        If Me.CtlGraphViewer.Graph IsNot Nothing Then
            Me.ScaleToHeight()
        End If
    End Sub

    Private Sub CtlScaleToWidth_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CtlScaleToWidth.Click
        If Me.CtlGraphViewer.Graph IsNot Nothing Then
            Me.ScaleToWidth()
        End If
    End Sub

    ''' <summary>
    ''' Scales the control's layout to the form's scale factor.
    ''' </summary>
    Private Sub GraphWizardStepControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        VisualStyleForm.ScaleControlToScaleFactor(Me)
    End Sub

    Public Overrides Property WizardStep As WizardStepBase
        Get
            Return Me.myWizardStep
        End Get
        Set(value As WizardStepBase)

            ' CType throws if the value is not a GraphWizardStepBase.
            Me.myWizardStep = CType(value, GraphWizardStepBase)

            If Me.myWizardStep.Description.Length = 0 Then
                Me.CtlDescription.Visible = False
            Else
                Me.CtlDescription.Text = Me.myWizardStep.Description
                ' The description is split at carriage returns and the label's height is
                ' multiplied by the number of pieces; for example, "A" & vbCrLf & "B" gives two
                ' pieces and doubles the height.
                Me.CtlDescription.Height *= Me.myWizardStep.Description.Split(CChar(vbCrLf)).Count
            End If

            ' One bordered, auto-sized label is added for each legend entry, colored with its fill
            ' color and placed after the existing toolbar controls.
            If Me.myWizardStep.LegendEntries.Count > 0 Then
                Me.CtlLegendLabel.Visible = True
                For Each legendEntry In Me.myWizardStep.LegendEntries
                    Dim legendLabel As New System.Windows.Forms.Label
                    legendLabel.Text = legendEntry.Text
                    legendLabel.BorderStyle = BorderStyle.FixedSingle
                    legendLabel.BackColor = ColorFromMsaglColor(legendEntry.FillColor)
                    legendLabel.TextAlign = ContentAlignment.MiddleCenter
                    legendLabel.AutoSize = True
                    Me.CtlToolbarFlowLayoutPanel.Controls.Add(legendLabel)
                Next
            End If

            ' The graph is assigned directly here because GraphChanged only covers later changes.
            Me.CtlGraphViewer.Graph = Me.myWizardStep.Graph

            ' With no commands the button panel is hidden; otherwise each command gets its own
            ' button.
            If Me.myWizardStep.GraphCommands.Count = 0 Then
                Me.CtlCommandButtonFlowLayoutPanel.Visible = False
            Else
                For Each graphCommand In Me.myWizardStep.GraphCommands
                    Dim button As New Button
                    button.Text = graphCommand.FriendlyName
                    button.Tag = graphCommand
                    button.AutoSize = True
                    button.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowOnly
                    button.Enabled = graphCommand.Enabled
                    If graphCommand.LegendFillColor.HasValue Then
                        button.BackColor = ColorFromMsaglColor(graphCommand.LegendFillColor.Value)
                    End If
                    CtlCommandButtonFlowLayoutPanel.Controls.Add(button)
                    CtlToolTip.SetToolTip(button, graphCommand.Description)
                    AddHandler button.Click, New EventHandler(AddressOf ButtonClickedHandler)
                    ' This subscription keeps the button's Enabled state matching the command. It
                    ' is removed again in the Disposed handler.
                    AddHandler graphCommand.EnabledChanged, New EventHandler(AddressOf CommandEnabledChangedHandler)
                    ' Dictionary.Add throws on a duplicate key, so each command can be registered
                    ' only once.
                    myButtonsByCommand.Add(graphCommand, button)
                Next
            End If
        End Set
    End Property


End Class
