''' <summary>
''' A base class for calculating current nodes, CanGoBack/CanGoForward values, 
''' and for navigation by GoBack/GoForward together with navigation history 
''' management.
''' </summary>
''' <typeparam name="TNode">
''' A type to be stored, representing a node.
''' </typeparam>
''' <remarks>
''' Use inner types of a history navigator as members of parent type and invoke corresponding
''' method of the history navigator in order to record an entry on a conscious change of current node.
''' </remarks>
Public Class HistoryNavigator(Of TNode)

	''' <summary>
	''' Fires when the value of the <c>CanGoBack</c> getter may change as a
	''' consequence of a change to the entries in the history log.
	''' </summary>
	Public Event CanGoBackChanged As EventHandler

	''' <summary>
	''' Raises the <c>CanGoBackChanged</c> event by invoking corresponding
	''' delegate.
	''' </summary>
	Protected Sub OnCanGoBackChanged()
		RaiseEvent CanGoBackChanged(Me, EventArgs.Empty)
	End Sub

	''' <summary>
	''' Fires when the value of the <c>CanGoForward</c> getter may change as a
	''' consequence of a change to the entries in the history log.
	''' </summary>
	Public Event CanGoForwardChanged As EventHandler

	''' <summary>
	''' Raises the <c>CanGoForwardChanged</c> event by invoking corresponding
	''' delegate.
	''' </summary>
	Protected Sub OnCanGoForwardChanged()
		RaiseEvent CanGoForwardChanged(Me, EventArgs.Empty)
	End Sub

#Disable Warning CA1003 ' Use generic event handler instances
	''' <summary>
	''' Fires when the value of the <c>CurrentNode</c> getter
	''' may change as a consequence of a change to the entries in the history log.
	''' </summary>
	Public Event CurrentNodeChanged As EventHandler
#Enable Warning CA1003 ' Use generic event handler instances

	''' <summary>
	''' Raises the <c>CurrentNodeChanged</c> event by invoking corresponding
	''' delegate.
	''' </summary>
	Protected Sub OnCurrentNodeChanged()
		RaiseEvent CurrentNodeChanged(Me, EventArgs.Empty)
	End Sub

	''' <summary>
	''' A <c>Stack(Of )</c> used for holding the current node and the nodes displayed prior to it.
	''' </summary>
	Private myBackLog As New Stack(Of TNode)

	''' <summary>
	''' A <c>Stack(Of )</c> used for holding the nodes displayed after the current node.
	''' </summary>
	Private myForwardLog As New Stack(Of TNode)

	''' <summary>
	''' Clears history data.
	''' </summary>
	''' <remarks>
	''' If history data contain any recorded nodes, Reset() clears the navigator's backlog and forward logs.
	''' Even if no recorded nodes are held, Reset() raises the <c>CanGoBackChanged</c>, <c>CanGoForwardChanged</c> (after
	''' raising <c>CanGoBackChanged</c>) and the <c>CurrentNodeChanged</c> events (after raising <c>CanGoForwardChanged</c>).
	''' <para>
	''' These calls have been introduced in order to force
	''' event handlers to request the current values of <c>CanGoBack</c>, <c>CanGoForward</c>, 
	''' and <c>CurrentNode</c> getters when calling <c>Reset()</c>.
	''' </para>
	''' </remarks>
	Public Sub Reset()
		' Events fire even when both logs were already empty, in the order back, forward,
		' current.
		If myBackLog.Count > 0 Then myBackLog.Clear()
		If myForwardLog.Count > 0 Then myForwardLog.Clear()
		OnCanGoBackChanged()
		OnCanGoForwardChanged()
		OnCurrentNodeChanged()
	End Sub

	''' <summary>
	''' Returns the currently selected <c>TNode</c> or the default value in case no entry 
	''' in the history log exists.
	''' </summary>
	Public ReadOnly Property CurrentNode() As TNode
		Get
			' Nothing yields the default of TNode, for example 0 when TNode is Integer.
			If myBackLog.Count = 0 Then Return Nothing Else Return myBackLog.Peek()
		End Get
	End Property

	''' <summary>
	''' Ensures that <c>CurrentNode</c> returns the supplied value.
	''' </summary>
	''' <param name="item">
	''' The current node after the call.
	''' </param>
	''' <remarks>
	''' Nothing happens in case the supplied item already is the current node.
	''' Otherwise <c>CanGoBackChanged</c> is raised in case going back becomes possible,
	''' <c>CanGoForwardChanged</c> is raised in case the forward log has been emptied,
	''' and <c>CurrentNodeChanged</c> is raised in any case.
	''' </remarks>
	Public Sub Record(ByVal item As TNode)
		' A node that equals the current node, by value or by its own Equals, is skipped.
		' Against an empty backlog, only a Nothing reference counts as the current node.
		If ReferenceEquals(CurrentNode, item) OrElse (myBackLog.Count > 0 AndAlso EqualityComparer(Of TNode).Default.Equals(CurrentNode, item)) Then Exit Sub
		myBackLog.Push(item)
		' A count of exactly 2 means this push moved CanGoBack from False to True. Later
		' pushes leave it True, so no event is raised for them.
		If myBackLog.Count = 2 Then OnCanGoBackChanged()
		' Recording a new node drops the whole forward branch, so GoForward cannot reach nodes
		' that were left by going back.
		If myForwardLog.Count > 0 Then
			myForwardLog.Clear()
			OnCanGoForwardChanged()
		End If
		OnCurrentNodeChanged()
	End Sub

	''' <summary>
	''' Returns True in case the <c>CurrentNode</c> has a predecessor
	''' within the backlog.
	''' </summary>
	Public ReadOnly Property CanGoBack() As Boolean
		Get
			' One entry is only the current node, so there is nothing to go back to.
			Return myBackLog.Count > 1
		End Get
	End Property

	''' <summary>
	''' Handles navigating back to the predecessor item of the current item. 
	''' If going forward becomes possible, the navigator raises the <c>CanGoForwardChanged</c>
	''' event.
	''' </summary>
	''' <remarks>
	''' If a predecessor exists, history navigators raise the <c>CurrentNodeChanged</c>
	''' event during the call to <c>GoBack()</c>.
	''' </remarks>
	Public Sub GoBack()
		' The top of the backlog is the current node and must stay, so going back needs at
		' least two entries.
		If myBackLog.Count <= 1 Then Exit Sub
		' The current node moves to the forward log, and the entry below it becomes the
		' current node.
		myForwardLog.Push(myBackLog.Pop)
		' A backlog of exactly 1 means going back has just become impossible.
		If myBackLog.Count = 1 Then OnCanGoBackChanged()
		' A forward log of exactly 1 means going forward has just become possible.
		If myForwardLog.Count = 1 Then OnCanGoForwardChanged()
		OnCurrentNodeChanged()
	End Sub

	''' <summary>
	''' Returns True in case the <c>CurrentNode</c> has a successor within the
	''' forward log.
	''' </summary>
	Public ReadOnly Property CanGoForward() As Boolean
		Get
			Return myForwardLog.Count > 0
		End Get
	End Property

	''' <summary>
	''' Handles navigating forward to the successor item of the current item.
	''' If going back becomes possible, the navigator raises the <c>CanGoBackChanged</c>
	''' event.
	''' </summary>
	''' <remarks>
	''' If forward log entries exist before the call to <c>GoForward()</c>, history
	''' navigators raise the <c>CurrentNodeChanged</c> event during the call to 
	''' <c>GoForward()</c>.
	''' </remarks>
	Public Sub GoForward()
		If myForwardLog.Count <= 0 Then Exit Sub
		myBackLog.Push(myForwardLog.Pop)
		' The backlog grows from 1 to 2 only when going back has just become possible.
		If myBackLog.Count = 2 Then OnCanGoBackChanged()
		' The forward log is now empty, so CanGoForward has just turned False.
		If myForwardLog.Count = 0 Then OnCanGoForwardChanged()
		OnCurrentNodeChanged()
	End Sub


End Class
