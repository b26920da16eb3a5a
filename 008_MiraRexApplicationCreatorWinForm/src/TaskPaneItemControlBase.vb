Imports MiraRex.ApplicationCreator.TaskPane
''' <summary>
''' Base for all task pane item controls.
''' </summary>
Public Class TaskPaneItemControlBase
    Implements ITaskPaneItemControl

    Private myApplicationCompleter As ApplicationCompleter
    Private myTaskPaneItem As ItemBase

    ''' <summary>
    ''' Neue Instanz.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        Me.InitializeComponent()
    End Sub


    ''' <summary>
    ''' Zugriff auf die Applikationsmethoden und -funktionen
    ''' </summary>
    ''' <value>Die Applikationsmethoden und -funktionen.</value>
    ''' <returns>Die verwendeten Applikationsmethoden und -funktionen.</returns>
    ''' <exception cref="ArgumentNullException"></exception>
    Public Property ApplicationCompleter() As ApplicationCompleter Implements ITaskPaneItemControl.ApplicationCompleter
        Get
            Return Me.myApplicationCompleter
        End Get
        Set(ByVal value As ApplicationCompleter)
            ' Nothing is rejected, so the collection control must have a completer before it
            ' creates controls.
            If value Is Nothing Then Throw New ArgumentNullException("ApplicationCompleter")
            Me.myApplicationCompleter = value
        End Set
    End Property

    ''' <summary>
    ''' Raised only when a different item instance is assigned.
    ''' </summary>
    Public Event TaskPaneItemChanged As EventHandler


    ''' <summary>
    ''' Raises the TaskPaneItemChanged event.
    ''' </summary>
    Protected Sub OnTaskPaneItemChanged()
        RaiseEvent TaskPaneItemChanged(Me, EventArgs.Empty)
    End Sub


    ''' <summary>
    ''' Access to this item.
    ''' </summary>
    ''' <value>This item.</value>
    ''' <returns>This item.</returns>
    ''' <exception cref="ArgumentNullException"></exception>
    Public Property TaskPaneItem() As ItemBase Implements ITaskPaneItemControl.TaskPaneItem
        Get
            Return Me.myTaskPaneItem
        End Get
        Set(ByVal value As ItemBase)
            If value Is Nothing Then Throw New ArgumentNullException("TaskPaneItem")
            ' This is a reference comparison. Assigning the same instance again raises no event.
            ' Because Nothing is rejected, the getter returns Nothing only before the first
            ' assignment.
            If Not value Is Me.myTaskPaneItem Then
                Me.myTaskPaneItem = value
                Me.OnTaskPaneItemChanged()
            End If
        End Set
    End Property


    ''' <summary>
    ''' Erzeugt die Steuerelemente für diesen Task Pane Item.
    ''' </summary>
    ''' <param name="factory">Factory-Objekt zur Erzeugung der Steuerelemente.</param>
    ''' <returns>True, falls Steuerelemente erzeugt wurden, false, falls nicht, was darauf hinweist, dass das Item nicht angeboten werden darf.</returns>
    ''' <remarks>Die Basisimplementation wirft immer eine NotImplementedException-Ausnahme.</remarks>
    Public Overridable Function CreateTaskPaneControls( _
        ByVal factory As TaskPaneControlFactory) As Boolean Implements ITaskPaneItemControl.CreateTaskPaneControls
        ' Every concrete item control must override this. An override that calls the base
        ' implementation would throw.
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Blendet alle Unteritems ein oder aus.
    ''' </summary>
    ''' <param name="visible"></param>
    Public Overridable Sub HideOrShowAllSubitems(ByVal visible As Boolean)
        ' Nur von Controls überschreiben, die auch Unteritems zeigen.
    End Sub

    ''' <summary>
    ''' Gibt an, ob Unteritems eingeblendet sind.
    ''' </summary>
    ''' <value>Unsichtbar machen oder einblenden.</value>
    ''' <returns></returns>
    ''' <remarks>Ist immer true, wenn es sich nicht um ein Steuerelement handelt, das Unteritems zeigt.</remarks>
    Public Overridable Property SubitemsVisible() As Boolean
        Get
            ' Controls without subitems always report them as visible. The setter ignores its
            ' value unless a subclass overrides it.
            Return True
        End Get
        Set(ByVal value As Boolean)
            ' Wird nur vom Steuerelement überschrieben, das Unteritems zeigt.
        End Set
    End Property

   
End Class
