' A row creation form that builds its ControlObjects after the designer setup, passing whether it
' is running outside design mode, and exposes them through both form interfaces. It attaches and
' detaches a handler on FindDataControlsForm.BeforeSelectRow that disables cNext before a row is
' selected.
Imports MiraRex.ApplicationCreator.WinForms.DataControls
Imports MiraRex.WinForms.StandardForms
Imports MiraRex.WinForms.Controls
Imports MiraRex.WinForms.Tools

Partial Public Class RowCreationForm

  Inherits RowCreationFormBase
  Implements IRowCreationForm

  Private myControlObjects As ControlObjects
  Public Sub New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    Me.myControlObjects = New ControlObjects(Me, Not Me.DesignMode)

  End Sub

  Public ReadOnly Property ControlObjects() As ControlObjects Implements IRowCreationForm.ControlObjects, ICoreWinForm.ControlObjects
    Get
      Return Me.myControlObjects
    End Get
  End Property

#Region "DataControls"
  ''' <summary>
  ''' AddDataControls and RemoveDataControls use the same handler method, so RemoveHandler detaches
  ''' exactly what AddHandler attached.
  ''' </summary>
  Private Sub AddDataControls()
    AddHandler Me.FindDataControlsForm.BeforeSelectRow, AddressOf Me.RowCreationForm_BeforeSelectRow
  End Sub
  Private Sub RemoveDataControls()
    RemoveHandler Me.FindDataControlsForm.BeforeSelectRow, AddressOf Me.RowCreationForm_BeforeSelectRow
  End Sub

  Private Sub RowCreationForm_BeforeSelectRow(ByVal sender As Object, ByVal e As EventArgs)
    Me.cNext.Enabled = False
  End Sub

#End Region

End Class
