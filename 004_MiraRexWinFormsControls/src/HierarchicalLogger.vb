Option Explicit On 
Option Strict On

Imports System.Text
Imports System.Collections.Generic

''' <summary>
'''  A control, which allows the escalation of hierarchical
'''  actions and the logging of messages.
''' </summary>
''' <remarks>
'''  The resulting information is displayed through a tree view.
''' </remarks>
Public Class HierarchicalLogger
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' This is the innermost unfinished action, and new nodes go beneath it. Nothing means new
    ''' nodes go at top level.
    ''' </summary>
    Dim currentNode As TreeNode

#Region "Ctor"
    ''' <summary>
    '''  Creates a control.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
#End Region

#Region "Implementation"
    Private Function Clean(ByVal s As String) As String

        ' CR, LF and tab become spaces, so every node stays on one line and tabs in the exported
        ' text mean only indentation. For example, "a" CR LF "b " becomes "a  b". A Nothing string
        ' throws.
        Return s.Replace(Chr(13), " ").Replace(Chr(10), " ").Replace(Chr(9), " ").Trim

    End Function

    Private Sub UpdateUI()

        If myAutoDoEvents Then
            ' DoEvents processes pending input, so handlers may run re-entrantly during logging.
            ' Update only repaints.
            Application.DoEvents()
        Else
            Update()
        End If

    End Sub

    Private Sub BuildText(ByVal sb As StringBuilder, ByVal nodes As TreeNodeCollection, ByVal indent As Integer)

        For Each n As TreeNode In nodes
            ' CR LF goes before every node except the first, so the text has no trailing line
            ' break.
            If sb.Length > 0 Then
                sb.Append(Chr(13))
                sb.Append(Chr(10))
            End If
            ' Each nesting level adds one tab, so a grandchild of a top-level node starts with two
            ' tabs.
            sb.Append(Chr(9), indent)
            sb.Append(n.Text)
            BuildText(sb, n.Nodes, indent + 1)
        Next

    End Sub

    Private Sub BuildText(ByVal list As IList(Of String), ByVal nodes As TreeNodeCollection, ByVal indent As Integer)

        For Each n As TreeNode In nodes
            list.Add(New String(Chr(9), indent) & n.Text)
            BuildText(list, n.Nodes, indent + 1)
        Next

    End Sub
#End Region

#Region "Logging API functions"
    ''' <summary>
    '''  Starts an action (with a specified Image).
    ''' </summary>
    Public Sub ActionStarted(ByVal name As String, ByVal imageIndex As Integer, ByVal selectedImageIndex As Integer)

        ' The trailing "..." marks a running action. ActionFinished replaces it only if the action
        ' took at least one second.
        Dim action As New TreeNode(Clean(name) & "...", imageIndex, selectedImageIndex)

        If currentNode Is Nothing Then
            ctlTreeView.Nodes.Add(action)
        Else
            currentNode.Nodes.Add(action)
        End If
        ' ActionFinished casts Tag to ActionInfo, so every node that becomes currentNode needs
        ' one.
        action.Tag = New ActionInfo(name)
        currentNode = action
        action.EnsureVisible()

        UpdateUI()

    End Sub

    ''' <summary>
    '''  Starts an action (with the given imageIndex). 
    ''' </summary>
    Public Sub ActionStarted(ByVal name As String, ByVal imageIndex As Integer)

        ActionStarted(name, imageIndex, imageIndex)

    End Sub

    ''' <summary>
    '''  Starts an action (with unspecified Image). 
    ''' </summary>
    Public Sub ActionStarted(ByVal name As String)

        ActionStarted(name, 0, 0)

    End Sub

    ''' <summary>
    '''  Logs a message (with specified Image).
    ''' </summary>
    Public Sub LogMessage(ByVal message As String, ByVal imageIndex As Integer, ByVal selectedImageIndex As Integer)

        ' Messages have no Tag and never become currentNode, so they cannot hold children.
        Dim messageNode As New TreeNode(Clean(message), imageIndex, selectedImageIndex)

        If currentNode Is Nothing Then
            ctlTreeView.Nodes.Add(messageNode)
        Else
            currentNode.Nodes.Add(messageNode)
        End If
        messageNode.EnsureVisible()

        UpdateUI()

    End Sub

    ''' <summary>
    '''  Logs a message (with an identical specified Image).
    ''' </summary>
    Public Sub LogMessage(ByVal message As String, ByVal imageIndex As Integer)

        LogMessage(message, imageIndex, imageIndex)

    End Sub

    ''' <summary>
    '''  Logs a message (with unspecified Image).
    ''' </summary>
    Public Sub LogMessage(ByVal message As String)

        LogMessage(message, 0, 0)

    End Sub

    Private Class ActionInfo

        Private myName As String
        Private myStartTime As Date
        Private myEndTime As Date

        Friend Sub New(ByVal name As String)
            If name Is Nothing OrElse name.Length = 0 Then
                Throw New ArgumentNullException("name")
            End If
            myName = name
            ' Timing uses local wall-clock time.
            myStartTime = Now
        End Sub

        Friend ReadOnly Property Name() As String
            Get
                Return myName
            End Get
        End Property

        Friend ReadOnly Property StartTime() As Date
            Get
                Return myStartTime
            End Get
        End Property

        Friend Sub StopTimer()
            myEndTime = Now
        End Sub

        Friend ReadOnly Property Duration() As TimeSpan
            Get
                ' This is meaningful only after StopTimer. Before that, myEndTime is the default
                ' Date.
                Return myEndTime.Subtract(StartTime)
            End Get
        End Property

    End Class

    ''' <summary>
    '''  Ends the current action and returns to the parent activity.
    ''' </summary>
    Public Sub ActionFinished()

        If currentNode Is Nothing Then
            Exit Sub
        End If
        Dim ai As ActionInfo = CType(currentNode.Tag, ActionInfo)
        ai.StopTimer()
        Dim ts As TimeSpan = ai.Duration
        ' The duration is truncated to whole seconds. For example, 75.4 s gives "Load (00:01:15)",
        ' while 0.8 s leaves the "..." text unchanged.
        Dim sec As New TimeSpan(ts.Days, ts.Hours, ts.Minutes, ts.Seconds)
        If sec.Seconds <> 0 OrElse sec.Minutes <> 0 OrElse sec.Hours <> 0 OrElse sec.Days <> 0 Then
            currentNode.Text = Clean(ai.Name) & " (" & sec.ToString & ")"
        End If
        ' For a top-level action Parent is Nothing, so logging returns to top level.
        currentNode = currentNode.Parent
        UpdateUI()

    End Sub

    ''' <summary>
    '''  Closes all open actions
    ''' </summary>
    Public Sub AllActionsFinished()

        ' This terminates because every call moves currentNode one level up.
        While currentNode IsNot Nothing
            ActionFinished()
        End While

    End Sub

    Public Property ImageList() As ImageList
        Get
            Return ctlTreeView.ImageList
        End Get
        Set(ByVal Value As ImageList)
            ctlTreeView.ImageList = Value
        End Set
    End Property

    Public Property BorderStyle() As System.Windows.Forms.BorderStyle
        Get
            Return ctlTreeView.BorderStyle
        End Get
        Set(ByVal Value As System.Windows.Forms.BorderStyle)
            ctlTreeView.BorderStyle = Value
        End Set
    End Property

    Private myAutoDoEvents As Boolean
    Public Property AutoDoEvents() As Boolean
        Get
            Return myAutoDoEvents
        End Get
        Set(ByVal value As Boolean)
            myAutoDoEvents = value
        End Set
    End Property

    Public Sub CopyLogToClipboard()

        Dim sb As New StringBuilder
        BuildText(sb, ctlTreeView.Nodes, 0)
        ' With an empty log the text is empty. Clipboard.SetText rejects an empty string with
        ' an exception, so the clipboard is cleared instead.
        If sb.Length = 0 Then
            My.Computer.Clipboard.Clear()
        Else
            My.Computer.Clipboard.SetText(sb.ToString)
        End If

    End Sub

    ''' <summary>
    '''  Appends all log information to the specified list.
    ''' </summary>
    Public Sub RetrieveLog(ByVal target As IList(Of String))

        If target Is Nothing Then
            Throw New ArgumentNullException("target")
        End If

        ' Existing entries in target are kept. One entry is added per node, indented with tabs as
        ' in the clipboard text.
        BuildText(target, ctlTreeView.Nodes, 0)

    End Sub

#End Region

End Class
