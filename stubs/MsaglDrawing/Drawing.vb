' STAND-IN: replaces the drawing layer of MSAGL (Microsoft.Msagl.Drawing), which no registry serves.
' Only what 007's graph wizard steps (GraphWizardStepBase, GraphWizardStepNodeEventArgs,
' GraphWizardStepLegendEntry, GraphWizardStepCommandBase) and 008's GraphWizardStepControl use:
' the types Graph and Node, and a Color with its A, R, G and B components.

''' <summary>
''' A drawable graph, as shown by a graph wizard step.
''' </summary>
Public Class Graph
End Class

''' <summary>
''' A drawable node of a <see cref="Graph"/>, known by its id.
''' </summary>
Public Class Node

  Private ReadOnly myId As String

  Public Sub New(ByVal id As String)
    myId = id
  End Sub

  Public ReadOnly Property Id As String
    Get
      Return myId
    End Get
  End Property

End Class

''' <summary>
''' A colour given by its alpha, red, green and blue components.
''' </summary>
Public Structure Color

  Private ReadOnly myA As Byte
  Private ReadOnly myR As Byte
  Private ReadOnly myG As Byte
  Private ReadOnly myB As Byte

  Public Sub New(ByVal a As Byte, ByVal r As Byte, ByVal g As Byte, ByVal b As Byte)
    myA = a
    myR = r
    myG = g
    myB = b
  End Sub

  Public ReadOnly Property A As Byte
    Get
      Return myA
    End Get
  End Property

  Public ReadOnly Property R As Byte
    Get
      Return myR
    End Get
  End Property

  Public ReadOnly Property G As Byte
    Get
      Return myG
    End Get
  End Property

  Public ReadOnly Property B As Byte
    Get
      Return myB
    End Get
  End Property

End Structure
