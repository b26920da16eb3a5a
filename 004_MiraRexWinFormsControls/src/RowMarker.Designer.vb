Partial Public Class RowMarker
	Inherits System.Windows.Forms.Control

	Private components As System.ComponentModel.IContainer

#Region "Component Designer-Unterstützung"
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If components IsNot Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	Private WithEvents cImageList As System.Windows.Forms.ImageList
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(RowMarker))
		Me.cImageList = New System.Windows.Forms.ImageList(Me.components)
		'
		'cImageList
		'
		Me.cImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth4Bit
		Me.cImageList.ImageSize = New System.Drawing.Size(16, 16)
		Me.cImageList.ImageStream = CType(resources.GetObject("cImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.cImageList.TransparentColor = System.Drawing.Color.Transparent

	End Sub
#End Region

End Class
