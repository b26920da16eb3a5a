Namespace TaskPane
    ''' <summary>
    ''' Represents something appearing in the taskpane, e.g. a subtitle, an
    ''' subtitle-item, an item to open a MasterForm or a procedure call.
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class ItemBase
        Inherits NamedObject
        Implements IHintable
        Implements ICheckable

        Private myHints As HintBaseCollection
        Private myFlowBreak As Boolean

        Protected Sub New(ByVal name As String)
            MyBase.New(name)
            myHints = New HintBaseCollection(Me)
        End Sub

        Protected Sub New(ByVal name As String, ByVal friendlyName As String)
            MyBase.New(name)
            myHints = New HintBaseCollection(Me)
            MyBase.FriendlyName = friendlyName
        End Sub

        ''' <summary>
        ''' Returns the hints assigned to the item.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Hints() As HintBaseCollection Implements IHintable.Hints
            Get
                Return myHints
            End Get
        End Property

        ''' <summary>
        ''' Checks this item's integrity.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Sub Check() Implements ICheckable.Check
            Hints.Check()
        End Sub

        ''' <summary>
        ''' Whether additional criteria are met so that this item may be offered
        ''' (eventually dynamically).
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable ReadOnly Property MayOffer() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' If set to True, the following item will appear in the next line.
        ''' </summary>
        Public Property FlowBreak() As Boolean
            Get
                Return myFlowBreak
            End Get
            Set(ByVal Value As Boolean)
                myFlowBreak = Value
            End Set
        End Property

    End Class
End Namespace
