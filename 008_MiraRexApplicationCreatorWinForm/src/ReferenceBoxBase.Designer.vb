Partial Class ReferenceBoxBase
    Inherits MiraRex.WinForms.Controls.ReferenceBox

    'Diese Methode überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'cSearch
        '
        Me.cSearch.Font = New System.Drawing.Font("Wingdings", 9.0!)
        Me.cSearch.Name = "cSearch"
        Me.cSearch.Text = "1"
        Me.cToolTip.SetToolTip(Me.cSearch, "Datei öffnen (Strg+O; Sie können auch eine Datei aus dem Explorer in dieses Feld " & _
                "ziehen.)")
        '
        'cClear
        '
        Me.cClear.Name = "cClear"
        Me.cToolTip.SetToolTip(Me.cClear, "Leeren (Entf)")
        '
        'cPanel
        '
        Me.cPanel.Name = "cPanel"
        '
        'cBrowse
        '
        Me.cBrowse.Name = "cBrowse"
        Me.cToolTip.SetToolTip(Me.cBrowse, "Ordner im Explorer anzeigen (Strg+E)")
        '
        'ReferenceBoxBase
        '
        Me.AllowDrop = True
        Me.Name = "ReferenceBoxBase"
        Me.SearchSymbol = MiraRex.WinForms.Controls.ReferenceBox.SearchSymbolStyle.Open
        Me.ResumeLayout(False)

    End Sub

End Class
