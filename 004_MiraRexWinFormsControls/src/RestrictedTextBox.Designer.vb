Partial Public Class RestrictedTextBox
    Inherits System.Windows.Forms.TextBox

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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()

    End Sub
#End Region

End Class
