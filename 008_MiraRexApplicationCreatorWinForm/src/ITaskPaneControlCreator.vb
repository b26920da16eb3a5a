Imports MiraRex.ApplicationCreator.TaskPane

''' <summary>
''' CanCreateControl and CreateControl must agree: when item.Control already holds a control from
''' this creator, CreateControl returns that control instead of creating a second one.
''' </summary>
Public Interface ITaskPaneControlCreator
    ''' <summary>
    ''' Gibt an, ob e.item.Control bereits eine Control enthält, die durch diesen Creator erzeugt wurde
    ''' oder ob ein neues Control erzeugt werden soll.
    ''' </summary>
    ''' <param name="item">Das <see cref="ItemBase">ItemBase</see>, welches ein Control enthalten soll.</param>
    ''' <returns>True, wenn Item.Control bereits ein erzeugtes Control enthält, ansonsten False.</returns>
    Function CanCreateControl(ByVal item As ItemBase) As Boolean

    ''' <summary>
    ''' Erzeugt ein neues Control und weist es e.item.Control zu.
    ''' Ist e.Item.Control bereits ein durch diesen Creator erzeugten Control zugewiesen,
    ''' soll dieses zurückgegeben werden.
    ''' </summary>
    ''' <param name="item">Das <see cref="ItemBase">ItemBase</see> an das das Control gebunden ist
    ''' bzw. gebunden werden soll.</param>
    ''' <returns>Das Control, welches an den in Item enthaltenen Daten gebunden ist bzw.
    ''' gebunden wird.</returns>
    Function CreateControl(ByVal item As ItemBase) As Control
End Interface
