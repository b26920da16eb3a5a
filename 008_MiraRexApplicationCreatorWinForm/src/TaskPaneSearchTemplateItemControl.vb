Imports MiraRex.ApplicationCreator.WinForms.Hints
Imports MiraRex.ApplicationCreator.TaskPane
Imports MiraRex.ApplicationCreator.TaskPane.TaskPaneContainer

''' <summary>
''' A control implementing <see cref="SearchTemplateItem" />s in a <see cref="TaskPaneContainer" />.
''' </summary>
Public Class TaskPaneSearchTemplateItemControl
    Inherits TaskPaneLinkItemControlBase

#Region "Constructor"

    ''' <summary>
    ''' Creates a new instance of <c>TaskPaneSearchTemplateItemControl</c>.
    ''' </summary>
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

#End Region

#Region "TaskPaneLinkItemClicked"

    ''' <summary>
    ''' Executes the search template of the <see cref="SearchTemplateItem" /> in
    ''' <see cref="TaskPaneItem"/>.
    ''' </summary>
    ''' <param name="sender">The <c>TaskPaneSearchTemplateItemControl</c> generating the event.</param>
    ''' <param name="e">The data associated with the raised event.</param>
    Private Sub TaskPaneOpenTableItemControl_TaskPaneLinkItemClicked(sender As Object, e As System.EventArgs) _
      Handles Me.TaskPaneLinkItemClicked
        ' The item must be a SearchTemplateItem; otherwise CType throws on click.
        Me.ApplicationCompleter.ExecuteSearchTemplate(CType(Me.TaskPaneItem, SearchTemplateItem).SearchTemplate)
    End Sub

#End Region

#Region "CreateTaskPaneControls"

    ''' <summary>
    ''' Called by <see cref="TaskPaneLinkItemControlBase.CreateTaskPaneControls" />. 
    ''' Sets <see cref="LinkItemControlBase.Icon" /> to the bitmap form the 
    ''' <see cref="TableIconHint" /> in
    ''' the <see cref="Table" /> returned by the <see cref="TableItemBase.Table" /> method of
    ''' <see cref="TaskPaneItem" />. If there is no such hint, the icon of the item's own hint stays, or else
    ''' <see cref="My.Resources.DefaultSearchTableTaskPaneIcon" /> is used.
    ''' </summary>
    ''' <param name="factory">The factory for creating controls. Must not be Nothing.</param>
    ''' <returns>True if the method was executed successfully, False otherwise.</returns>
    Public Overrides Function CreateTaskPaneControls(factory As TaskPaneControlFactory) As Boolean
        ' If base creation fails, no icon is set and False is returned.
        If MyBase.CreateTaskPaneControls(factory) Then
            ' Here the item must be an OpenTableItem, because the icon comes from its table's
            ' hints; otherwise CType throws.
            Dim tableIconHint As TableIconHint = TableIconHint.Find(CType(Me.TaskPaneItem, OpenTableItem).Table.Hints)
            ' A table without an icon hint keeps the item's icon, else gets the default search icon.
            If Not tableIconHint Is Nothing Then
                Me.Icon = tableIconHint.IconAsBitmap
            ElseIf Me.Icon IsNot Nothing Then
                ' Keep the icon the base took from the item.
            Else
                Me.Icon = My.Resources.DefaultSearchTableTaskPaneIcon.ToBitmap()
            End If
            Return True
        Else
            Return False
        End If
    End Function

#End Region

End Class
