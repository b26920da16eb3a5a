' STAND-IN for the GDI graph viewer of MSAGL (Microsoft.Msagl.GraphViewerGdi), a renderer that no
' registry serves and that is not rebuilt here. Only the members that 008's GraphWizardStepControl
' (and its designer) calls. It holds the graph it is given and its zoom, and draws no graph: no
' layout is made, so there are no drawn entities and nothing is under the mouse.

Imports Microsoft.Msagl.Core.Geometry.Curves
Imports Microsoft.Msagl.Drawing

Public Enum LayoutMethod
    SugiyamaScheme
    MDS
    Ranking
    IcrementalLayout
    UseSettingsOfTheGraph
End Enum

''' <summary>The drawn form of a node of the graph.</summary>
Public Class DNode
    Public Sub New(ByVal node As Node)
        Me.Node = node
    End Sub

    Public ReadOnly Property Node As Node
End Class

''' <summary>Draws a graph onto a bitmap or into a rectangle of a Graphics; draws the background only.</summary>
Public Class GraphRenderer
    Private ReadOnly myGraph As Graph

    Public Sub New(ByVal graph As Graph)
        myGraph = graph
    End Sub

    Public Sub Render(ByVal graphics As System.Drawing.Graphics, ByVal left As Integer, ByVal top As Integer, ByVal width As Integer, ByVal height As Integer)
        graphics.FillRectangle(System.Drawing.Brushes.White, left, top, width, height)
    End Sub

    Public Sub Render(ByVal image As System.Drawing.Image)
        Using graphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(image)
            Render(graphics, 0, 0, image.Width, image.Height)
        End Using
    End Sub
End Class

''' <summary>The viewer control: a drawing panel with the graph, its zoom and transformation.</summary>
Public Class GViewer
    Inherits UserControl

    Private ReadOnly myDrawingPanel As New Panel With {.Dock = DockStyle.Fill}
    Private myGraph As Graph
    Private myTransform As PlaneTransformation = New PlaneTransformation()
    Private myZoomF As Double = 1.0R

    Public Sub New()
        Controls.Add(myDrawingPanel)
    End Sub

    Public Event ObjectUnderMouseCursorChanged As EventHandler

    Public Property Graph As Graph
        Get
            Return myGraph
        End Get
        Set(ByVal value As Graph)
            myGraph = value
            myTransform = New PlaneTransformation()
            Invalidate()
        End Set
    End Property

    ''' <summary>The layout of the graph; the stand-in makes none.</summary>
    Public ReadOnly Property GraphWithLayout As Microsoft.Msagl.Core.Layout.GeometryGraph
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property GraphWidth As Double
        Get
            Return If(GraphWithLayout Is Nothing, 0, GraphWithLayout.Width)
        End Get
    End Property

    Public ReadOnly Property GraphHeight As Double
        Get
            Return If(GraphWithLayout Is Nothing, 0, GraphWithLayout.Height)
        End Get
    End Property

    ''' <summary>Setting Nothing makes the viewer compute the transformation again (the identity).</summary>
    Public Property Transform As PlaneTransformation
        Get
            Return myTransform
        End Get
        Set(ByVal value As PlaneTransformation)
            myTransform = If(value, New PlaneTransformation())
        End Set
    End Property

    Public ReadOnly Property DrawingPanel As Control
        Get
            Return myDrawingPanel
        End Get
    End Property

    Public ReadOnly Property Entities As IEnumerable(Of Object)
        Get
            Return New Object() {}
        End Get
    End Property

    Public ReadOnly Property ObjectUnderMouseCursor As Object
        Get
            Return Nothing
        End Get
    End Property

    Public Property ZoomF As Double
        Get
            Return myZoomF
        End Get
        Set(ByVal value As Double)
            myZoomF = value
            Invalidate()
        End Set
    End Property

    Public Sub ZoomInPressed()
        ZoomF *= ZoomFactor
    End Sub

    Public Sub ZoomOutPressed()
        ZoomF /= ZoomFactor
    End Sub

    Private Const ZoomFactor As Double = 1.25R

    Public Overloads Sub Invalidate(ByVal entity As DNode)
        Invalidate()
    End Sub

    Public Property AsyncLayout As Boolean
    Public Property BackwardEnabled As Boolean
    Public Property ForwardEnabled As Boolean
    Public Property BuildHitTree As Boolean
    Public Property CurrentLayoutMethod As LayoutMethod = LayoutMethod.UseSettingsOfTheGraph
    Public Property LayoutAlgorithmSettingsButtonVisible As Boolean
    Public Property LayoutEditingEnabled As Boolean
    Public Property MouseHitDistance As Double
    Public Property NavigationVisible As Boolean
    Public Property NeedToCalculateLayout As Boolean
    Public Property PanButtonPressed As Boolean
    Public Property SaveAsImageEnabled As Boolean
    Public Property SaveAsMsaglEnabled As Boolean
    Public Property SaveButtonVisible As Boolean
    Public Property SaveGraphButtonVisible As Boolean
    Public Property SaveInVectorFormatEnabled As Boolean
    Public Property ToolBarIsVisible As Boolean
    Public Property ZoomWindowThreshold As Double
End Class
