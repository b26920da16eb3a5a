Imports MiraRex.ApplicationCreator.TaskPane

''' <summary>
''' A control shown for a task pane item. Set ApplicationCompleter and TaskPaneItem before calling
''' CreateTaskPaneControls, because that call builds the controls from TaskPaneItem's settings.
''' </summary>
Public Interface ITaskPaneItemControl

    ''' <summary>
    ''' Gibt den ApplicationCompleter an, zu dem die aktuelle Control gehört bzw. setzt diesen.
    ''' </summary>
    ''' <value>Der <see cref="ApplicationCompleter">ApplicationCompleter</see>, zu dem die aktuelle 
    ''' Control gehört.</value>
    Property ApplicationCompleter() As ApplicationCompleter

    ''' <summary>
    ''' Gibt das <see cref="TaskPane.ItemBase">TaskPane-Item</see> an, welches die aktuell
    ''' angezeigte Control repräsentiert bzw. setzt dieses.
    ''' </summary>
    Property TaskPaneItem() As ItemBase

    ''' <summary>
    ''' Läßt die Control aufgrund der Einstellungen in TaskPaneItem
    ''' Controls für die TaskPane erzeugen.
    ''' </summary>
    ''' <param name="factory">Die <see cref="TaskPaneControlFactory">TaskPaneControlFactory</see>,
    ''' mit deren Hilfe die benötigten Controls erzeugt werden sollen.</param>
    Function CreateTaskPaneControls(ByVal factory As TaskPaneControlFactory) As Boolean
End Interface
