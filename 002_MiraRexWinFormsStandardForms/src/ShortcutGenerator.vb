' Assigns distinct keyboard mnemonics to controls, tool strip items and menu items by inserting an
' ampersand before one character of each caption. Each item is wrapped in an adapter that reads
' its caption, strips existing ampersands and lists its candidate characters.
' StartFindingShortcuts hands the adapters to a low-priority worker thread. That thread backtracks
' over the candidates for up to ten seconds and then posts the new captions to the UI thread with
' BeginInvoke. FinishFindingShortcuts waits for that thread and keeps the characters it used, and
' a child generator linked through ParentShortcutGenerator excludes those characters from its own
' search. The shared overloads build one generator per menu level, recursively.
Imports System.Threading

Public Class ShortcutGenerator
    ''' <summary>
    ''' Adapters for every added item; the worker receives a copy of this list when it is built, so
    ''' items added after StartFindingShortcuts are not part of the running search.
    ''' </summary>
    Private myShortcutControls As New ShortcutControlCollection
    ''' <summary>
    ''' Set only between a start that had items and the matching finish or abort;
    ''' StartFindingShortcuts uses it to reject a second start.
    ''' </summary>
    Private backgroundWorker As ShortcutGeneratorBackgroundWorker
    ''' <summary>
    ''' Shared by all instances: each generator made by the shared StartFindingShortcuts overloads
    ''' stays here until AbortFindingMenuShortcuts aborts it and clears the list.
    ''' </summary>
    Private Shared generatorsToAbort As New ShortcutGeneratorCollection
    ''' <summary>
    ''' Upper-case characters applied by this generator's finished searches, accumulated over
    ''' repeated start and finish rounds and read by child generators.
    ''' </summary>
    Private myUsedShortcutsUpper As New HashSet(Of Char)

    Public Sub Add(ByVal control As Control)
        myShortcutControls.Add(New ControlShortcutControl(control))
    End Sub

    Public Sub Add(ByVal item As ToolStripItem)
        myShortcutControls.Add(New ToolStripItemShortcutControl(item))
    End Sub

    Public Sub Add(ByVal item As MenuItem)
        myShortcutControls.Add(New MenuItemShortcutControl(item))
    End Sub

    Public Property ParentShortcutGenerator As ShortcutGenerator

    ''' <summary>
    ''' Blocks until the parent's search has finished, then walks up the ParentShortcutGenerator
    ''' chain collecting each ancestor's used characters, so a child avoids mnemonics taken at any
    ''' higher level; with no parent the set is empty.
    ''' </summary>
    Public Function GetParentShortcutGeneratorUsedCharactersUpper() As HashSet(Of Char)
        Dim result As New HashSet(Of Char)
        If ParentShortcutGenerator IsNot Nothing Then
            ParentShortcutGenerator.FinishFindingShortcuts()
            result.UnionWith(ParentShortcutGenerator.myUsedShortcutsUpper)
            result.UnionWith(ParentShortcutGenerator.GetParentShortcutGeneratorUsedCharactersUpper)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Candidate characters are upper case, so an entry here only blocks a candidate that equals it
    ''' exactly.
    ''' </summary>
    Public ReadOnly Property ForbiddenCharacters As New HashSet(Of Char)

    ''' <summary>
    ''' Captions are read here on the calling thread, before the worker thread starts. With no added
    ''' items nothing starts and the worker stays Nothing, so this may be called again.
    ''' </summary>
    Public Sub StartFindingShortcuts()
        If backgroundWorker Is Nothing Then
            If myShortcutControls.Count > 0 Then
                myShortcutControls.ReadAllText()
                Dim allForbiddenCharacters As New HashSet(Of Char)(ForbiddenCharacters)
                ' Waits for the whole parent chain to finish, so the parent's used characters are
                ' final before this search begins.
                allForbiddenCharacters.UnionWith(GetParentShortcutGeneratorUsedCharactersUpper)
                backgroundWorker = New ShortcutGeneratorBackgroundWorker(myShortcutControls, allForbiddenCharacters)
                backgroundWorker.StartWork()
            End If
        Else
            Throw New InvalidOperationException("StartFindingShortcuts kann nicht mehrfach aufgerufen werden.")
        End If
    End Sub

    ''' <summary>
    ''' Waits for the worker thread, including its posting of captions, then keeps the characters it
    ''' used; does nothing when no search is running.
    ''' </summary>
    Public Sub FinishFindingShortcuts()
        If backgroundWorker IsNot Nothing Then
            backgroundWorker.FinishWork()
            myUsedShortcutsUpper.UnionWith(backgroundWorker.UsedShortcutsUpper)
            backgroundWorker = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The worker's status is set to aborted before the join, so its search stops early and no
    ''' captions change; the characters it used are not kept.
    ''' </summary>
    Public Sub AbortFindingShortcuts()
        If backgroundWorker IsNot Nothing Then
            backgroundWorker.AbortWork()
            backgroundWorker = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Blocks the caller for the search time plus any caption retries in ApplyShortcuts.
    ''' </summary>
    Public Sub GenerateShortcuts()
        StartFindingShortcuts()
        FinishFindingShortcuts()
    End Sub

    ''' <summary>
    ''' Each submenu gets its own generator, so mnemonics are kept distinct only among siblings.
    ''' Submenus are processed first, each blocking, and items captioned "-" are left out.
    ''' </summary>
    Public Shared Sub GenerateShortcuts(ByVal item As MenuItem)
        Dim shortcutGenerator As New ShortcutGenerator
        For Each newItem As MenuItem In item.MenuItems
            If newItem.MenuItems.Count > 0 Then GenerateShortcuts(newItem)
            If newItem.Text <> "-" Then shortcutGenerator.Add(newItem)
        Next
        shortcutGenerator.GenerateShortcuts()
    End Sub

    Public Shared Sub GenerateShortcuts(ByVal menu As Menu)
        Dim shortcutGenerator As New ShortcutGenerator
        For Each newItem As MenuItem In menu.MenuItems
            If newItem.MenuItems.Count > 0 Then GenerateShortcuts(newItem)
            If newItem.Text <> "-" Then shortcutGenerator.Add(newItem)
        Next
        shortcutGenerator.GenerateShortcuts()
    End Sub

    ''' <summary>
    ''' Non-blocking variant: each level's generator is registered in generatorsToAbort before it
    ''' starts, and its worker thread applies the captions without anyone waiting on it.
    ''' </summary>
    Public Shared Sub StartFindingShortcuts(ByVal item As MenuItem)
        Dim shortcutGenerator As New ShortcutGenerator
        For Each newItem As MenuItem In item.MenuItems
            If newItem.MenuItems.Count > 0 Then StartFindingShortcuts(newItem)
            If newItem.Text <> "-" Then shortcutGenerator.Add(newItem)
        Next
        generatorsToAbort.Add(shortcutGenerator)
        shortcutGenerator.StartFindingShortcuts()
    End Sub

    Public Shared Sub StartFindingShortcuts(ByVal dropDownItem As ToolStripDropDownItem)
        Dim shortcutGenerator As New ShortcutGenerator
        For Each newItem As ToolStripItem In dropDownItem.DropDownItems
            ' Recurses only into drop-down items that have children, giving them a separate
            ' generator; separators are excluded from the search.
            If TypeOf newItem Is ToolStripDropDownItem AndAlso CType(newItem, ToolStripDropDownItem).DropDownItems.Count > 0 Then StartFindingShortcuts(newItem)
            If Not TypeOf newItem Is ToolStripSeparator Then shortcutGenerator.Add(newItem)
        Next
        generatorsToAbort.Add(shortcutGenerator)
        shortcutGenerator.StartFindingShortcuts()
    End Sub

    Public Shared Sub StartFindingShortcuts(ByVal menu As ToolStrip)
        Dim shortcutGenerator As New ShortcutGenerator
        For Each newItem As ToolStripItem In menu.Items
            If TypeOf newItem Is ToolStripDropDownItem AndAlso CType(newItem, ToolStripDropDownItem).DropDownItems.Count > 0 Then StartFindingShortcuts(newItem)
            If Not TypeOf newItem Is ToolStripSeparator Then shortcutGenerator.Add(newItem)
        Next
        generatorsToAbort.Add(shortcutGenerator)
        shortcutGenerator.StartFindingShortcuts()
    End Sub

    Public Shared Sub StartFindingShortcuts(ByVal menu As Menu)
        Dim shortcutGenerator As New ShortcutGenerator
        For Each newItem As MenuItem In menu.MenuItems
            If newItem.MenuItems.Count > 0 Then StartFindingShortcuts(newItem)
            If newItem.Text <> "-" Then shortcutGenerator.Add(newItem)
        Next
        generatorsToAbort.Add(shortcutGenerator)
        shortcutGenerator.StartFindingShortcuts()
    End Sub

    ''' <summary>
    ''' Aborts every registered generator, waiting for each worker thread in turn, then empties the
    ''' registry.
    ''' </summary>
    Public Shared Sub AbortFindingMenuShortcuts()
        For Each shortcutGenerator As ShortcutGenerator In generatorsToAbort
            shortcutGenerator.AbortFindingShortcuts()
        Next
        generatorsToAbort.Clear()
    End Sub

    ''' <summary>
    ''' Adapter base: subclasses supply caption reading and writing, while this class holds the
    ''' stripped caption, its candidate characters and the index of the chosen one.
    ''' </summary>
    Private MustInherit Class ShortcutControlBase : Implements IComparable
        Protected MustOverride Function GetCurrentText() As String
        Public MustOverride Function CanSetText() As Boolean
        Public MustOverride Sub SetText(ByVal text As String)
        Private myItemText As String
        Private myUniqueCharacters As String = String.Empty
        ''' <summary>
        ''' Index into myUniqueCharacters; a value equal to its length means no shortcut is chosen.
        ''' </summary>
        Private myShortcutIndex As Integer

        Public ReadOnly Property ItemText As String
            Get
                Return myItemText
            End Get
        End Property

        Public ReadOnly Property UniqueCharacters As String
            Get
                Return myUniqueCharacters
            End Get
        End Property

        ''' <summary>
        ''' Decides whether ApplyShortcuts still gives an item its first candidate when the search
        ''' found no distinct character for it.
        ''' </summary>
        Public Overridable ReadOnly Property UseFirstLetterByDefault As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Collects upper-cased letters and digits in order of first appearance without repeats,
        ''' falling back to any non-space character when there are none. For example, "&amp;Open
        ''' File" gives "Open File" with candidates "OPENFIL", and "..." gives ".".
        ''' </summary>
        Public Sub ReadText()
            Dim text As New Text.StringBuilder
            Dim [char] As Char
            ' The evaluator returns a matched "&&" unchanged and replaces a lone "&" with nothing,
            ' so "A && &B" becomes "A && B".
            myItemText = System.Text.RegularExpressions.Regex.Replace(GetCurrentText(), "&&|&", Function(m) If(m.Length = 2, m.Value, String.Empty))
            myShortcutIndex = 0
            For i As Integer = 0 To myItemText.Length - 1
                [char] = Char.ToUpper(myItemText(i))
                If Char.IsLetterOrDigit([char]) AndAlso text.ToString.IndexOf([char]) < 0 Then text.Append([char])
            Next
            If text.Length = 0 Then
                For i As Integer = 0 To myItemText.Length - 1
                    [char] = Char.ToUpper(myItemText(i))
                    If [char] <> " "c AndAlso text.ToString.IndexOf([char]) < 0 Then text.Append([char])
                Next
            End If
            myUniqueCharacters = text.ToString
        End Sub

        Public Property ShortcutIndex As Integer
            Get
                Return myShortcutIndex
            End Get
            Set(ByVal value As Integer)
                ' Accepts 0 through the candidate count inclusive; the upper bound is the
                ' no-shortcut value.
                If (value < 0) Or (value > myUniqueCharacters.Length) Then Throw New ArgumentOutOfRangeException("ShortCutIndex")
                myShortcutIndex = value
            End Set
        End Property

        Public ReadOnly Property ShortcutCharacter As Char
            Get
                ' Throws when the index holds the no-shortcut value, so callers test the index
                ' first.
                Return myUniqueCharacters(myShortcutIndex)
            End Get
        End Property

        Public ReadOnly Property ShortcutValue As Integer
            Get
                ' UTF-16 code unit of the chosen character, used directly as the index into the
                ' worker's 65536-bit table.
                Return AscW(ShortcutCharacter)
            End Get
        End Property

        ''' <summary>
        ''' Set by ApplyShortcuts once the caption has been posted, so later retry rounds skip the
        ''' item.
        ''' </summary>
        Public Property IsApplied As Boolean

        ''' <summary>
        ''' Orders items by candidate count alone, fewest first, and sorts a Nothing argument first;
        ''' the Order By in GetArray relies on this.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            If obj Is Nothing Then
                Return 1
            Else
                Dim l1 As Integer = myUniqueCharacters.Length
                Dim l2 As Integer = CType(obj, ShortcutControlBase).UniqueCharacters.Length
                If l1 < l2 Then
                    Return -1
                ElseIf l1 > l2 Then
                    Return 1
                Else
                    Return 0
                End If
            End If
        End Function

        ''' <summary>
        ''' Shallow copy: the snapshot keeps the current ShortcutIndex while sharing the wrapped
        ''' object and strings with the original.
        ''' </summary>
        Public Function Clone() As ShortcutControlBase
            Return CType(MemberwiseClone(), ShortcutControlBase)
        End Function
    End Class

    Private Class ControlShortcutControl : Inherits ShortcutControlBase
        Private myControl As Control

        Private Delegate Sub UpdateControlTextDelegate(ByVal ctrl As Control, ByVal text As String)

        Private Sub UpdateControlText(ByVal ctrl As Control, ByVal text As String)
            ctrl.Text = text
        End Sub

        Public Sub New(ByVal control As Control)
            If control Is Nothing Then Throw New ArgumentNullException(NameOf(control))
            myControl = control
        End Sub

        Protected Overrides Function GetCurrentText() As String
            Return myControl.Text
        End Function

        Public Overrides ReadOnly Property UseFirstLetterByDefault As Boolean
            Get
                ' Buttons return False, so a button for which the search found no distinct
                ' character keeps its caption without a mnemonic.
                Return Not TypeOf myControl Is Button
            End Get
        End Property

        ''' <summary>
        ''' BeginInvoke needs a window handle; while this is False, ApplyShortcuts keeps retrying.
        ''' </summary>
        Public Overrides Function CanSetText() As Boolean
            Return myControl.IsHandleCreated
        End Function

        Public Overrides Sub SetText(ByVal text As String)
            ' Queued to the thread that owns the handle; the worker thread does not wait for the
            ' caption to change.
            myControl.BeginInvoke(New UpdateControlTextDelegate(AddressOf UpdateControlText), myControl, text)
        End Sub

    End Class

    Private Class MenuItemShortcutControl : Inherits ShortcutControlBase
        Private myMenuItem As MenuItem

        Private Delegate Sub UpdateMenuItemTextDelegate(ByVal item As MenuItem, ByVal text As String)

        Private Sub UpdateMenuItemText(ByVal item As MenuItem, ByVal text As String)
            item.Text = text
        End Sub

        Public Sub New(ByVal menuItem As MenuItem)
            If menuItem Is Nothing Then Throw New ArgumentNullException(NameOf(menuItem))
            myMenuItem = menuItem
        End Sub

        Protected Overrides Function GetCurrentText() As String
            Return myMenuItem.Text
        End Function

        Public Overrides Function CanSetText() As Boolean
            ' Captions are posted through the form that owns the main menu, so the item must
            ' belong to a MainMenu whose form already has a handle.
            Return myMenuItem.GetMainMenu IsNot Nothing AndAlso myMenuItem.GetMainMenu.GetForm IsNot Nothing AndAlso myMenuItem.GetMainMenu.GetForm.IsHandleCreated
        End Function

        Public Overrides Sub SetText(ByVal text As String)
            myMenuItem.GetMainMenu.GetForm.BeginInvoke(New UpdateMenuItemTextDelegate(AddressOf UpdateMenuItemText), myMenuItem, text)
        End Sub

    End Class

    Private Class ToolStripItemShortcutControl : Inherits ShortcutControlBase
        Private myToolStripItem As ToolStripItem

        Private Delegate Sub UpdateToolStripItemTextDelegate(ByVal item As ToolStripItem, ByVal text As String)

        Private Sub UpdateToolStripItemText(ByVal item As ToolStripItem, ByVal text As String)
            item.Text = text
        End Sub

        Public Sub New(ByVal toolStripItem As ToolStripItem)
            If toolStripItem Is Nothing Then Throw New ArgumentNullException(NameOf(toolStripItem))
            myToolStripItem = toolStripItem
        End Sub

        Protected Overrides Function GetCurrentText() As String
            Return myToolStripItem.Text
        End Function

        Public Overrides Function CanSetText() As Boolean
            ' Posting goes through the item's current parent ToolStrip, which must exist and have
            ' a handle.
            Return myToolStripItem.GetCurrentParent IsNot Nothing AndAlso myToolStripItem.GetCurrentParent.IsHandleCreated
        End Function

        Public Overrides Sub SetText(ByVal text As String)
            myToolStripItem.GetCurrentParent.BeginInvoke(New UpdateToolStripItemTextDelegate(AddressOf UpdateToolStripItemText), myToolStripItem, text)
        End Sub

    End Class

    Private Class ShortcutControlCollection : Inherits List(Of ShortcutControlBase)
        Public Sub ReadAllText()
            For Each item As ShortcutControlBase In Me
                item.ReadText()
            Next
        End Sub
        ''' <summary>
        ''' Drops items without candidates and sorts the rest by candidate count, fewest first; the
        ''' worker searches from the end of this array.
        ''' </summary>
        Public Function GetArray() As ShortcutControlBase()
            Return (From item In Me
                    Where Not item.UniqueCharacters.Length = 0
                    Order By item).ToArray
        End Function
    End Class

    Private Class ShortcutGeneratorBackgroundWorker
        Private controls() As ShortcutControlBase
        ''' <summary>
        ''' Clones taken at the deepest point the search has reached; ApplyShortcuts applies these,
        ''' not the live adapters.
        ''' </summary>
        Private bestResultSoFar() As ShortcutControlBase
        ''' <summary>
        ''' Number of trailing items with distinct characters in bestResultSoFar; -1 means no item
        ''' was ever assigned.
        ''' </summary>
        Private bestCountSoFar As Integer = -1
        Private workerThread As Thread
        Private Enum WorkerStatus
            NotRunning
            Searching
            Aborted
            TimedOut
            FinishedSuccessfully
        End Enum
        Private status As WorkerStatus = WorkerStatus.NotRunning
        ''' <summary>
        ''' One bit per UTF-16 code unit; True means the character is still free.
        ''' </summary>
        Private freeChars As New Collections.BitArray(&H10000)
        Private maxTime As Date
        Private myForbiddenCharacters As HashSet(Of Char)
        Public ReadOnly Property UsedShortcutsUpper As New HashSet(Of Char)

        ''' <summary>
        ''' Applies bestResultSoFar, retrying items whose target has no handle yet every millisecond
        ''' for up to about 5000 rounds. An abort ends the loop because it skips every item and so
        ''' leaves allApplied True.
        ''' </summary>
        Private Sub ApplyShortcuts()
            If bestCountSoFar < 0 Then Return
            Dim s As String
            Dim count As Integer
            Dim allApplied As Boolean
            Do
                allApplied = True
                For Each item As ShortcutControlBase In bestResultSoFar
                    If Not (item.IsApplied Or status = WorkerStatus.Aborted) Then
                        ' An item with no distinct character falls back to its first candidate
                        ' unless its adapter opts out; that character may repeat another item's
                        ' mnemonic.
                        If item.ShortcutIndex = item.UniqueCharacters.Length AndAlso item.UseFirstLetterByDefault Then item.ShortcutIndex = 0
                        If item.ShortcutIndex < item.UniqueCharacters.Length Then
                            ' Inserts the ampersand before the first occurrence of the chosen
                            ' character in the upper-cased caption; "Open File" with index 1
                            ' (candidate P) becomes "O&pen File".
                            s = item.ItemText.Insert(item.ItemText.ToUpper.IndexOf(item.UniqueCharacters(item.ShortcutIndex)), "&")
                            If item.CanSetText Then
                                If status <> WorkerStatus.Aborted Then
                                    item.IsApplied = True
                                    UsedShortcutsUpper.Add(Char.ToUpper(item.ShortcutCharacter))
                                    Try
                                        item.SetText(s)
                                    Catch ex As ObjectDisposedException

                                    End Try
                                End If
                            Else
                                allApplied = False
                            End If
                        End If
                    End If
                Next
                ' Only rounds that leave an item unapplied sleep and count toward the limit.
                If status <> WorkerStatus.Aborted And Not allApplied Then
                    Thread.Sleep(1)
                    count += 1
                End If
            Loop Until allApplied Or count > 5000
        End Sub

        Private Sub CloneResult()
            ReDim bestResultSoFar(controls.Length - 1)
            For i As Integer = 0 To controls.Length - 1
                bestResultSoFar(i) = controls(i).Clone()
            Next
        End Sub

        ''' <summary>
        ''' Depth-first backtracking from the end of controls toward index 0. Each item tries its
        ''' candidates in order: it reserves a free one, refreshes the snapshot if more items are
        ''' now assigned than before, and descends to the next item. No branch skips an item, so the
        ''' count is how many trailing items got distinct characters in a row. Reaching index -1
        ''' means every item got one, and the search stops.
        ''' </summary>
        Private Sub TryControl(ByVal controlIndex As Integer)
            If controlIndex < 0 Then
                status = WorkerStatus.FinishedSuccessfully
            Else
                Dim control As ShortcutControlBase = controls(controlIndex)
                Dim val As Integer
                Dim currentItemCount As Integer

                control.ShortcutIndex = 0
                While (control.ShortcutIndex < control.UniqueCharacters.Length) And status = WorkerStatus.Searching
                    val = control.ShortcutValue
                    If freeChars.Get(val) Then
                        freeChars.Set(val, False)
                        currentItemCount = controls.Length - controlIndex
                        ' Example with sorted candidates "A" and "AB": the last item takes A (best
                        ' 1). The first item finds A taken and runs out, so the last item frees A
                        ' and takes B. The first item then takes A, best becomes 2, and index -1
                        ' ends the search.
                        If currentItemCount > bestCountSoFar Then
                            CloneResult()
                            bestCountSoFar = currentItemCount
                        End If
                        TryControl(controlIndex - 1)
                        ' Once the search has ended, the character and the index are left in place
                        ' instead of being unwound.
                        If status = WorkerStatus.Searching Then
                            freeChars.Set(val, True)
                            control.ShortcutIndex += 1
                        End If
                    Else
                        ' The deadline is tested only on collisions; once it has passed, the new
                        ' status stops every loop up the recursion.
                        If Now < maxTime Then
                            control.ShortcutIndex += 1
                        Else
                            status = WorkerStatus.TimedOut
                        End If
                    End If
                End While
            End If
        End Sub

        Private Sub DoWork()
            maxTime = Now.AddSeconds(10)
            ' Every item starts at the no-shortcut index, so an item the search has not reached
            ' shows no shortcut in any snapshot.
            For Each item As ShortcutControlBase In controls
                item.ShortcutIndex = item.UniqueCharacters.Length
            Next
            freeChars.SetAll(True)
            For Each item As Char In myForbiddenCharacters
                freeChars.Set(AscW(item), False)
            Next
            TryControl(controls.Length - 1)
            ' A timed-out search still applies its best partial assignment; an aborted one applies
            ' nothing.
            If status = WorkerStatus.FinishedSuccessfully Or status = WorkerStatus.TimedOut Then
                ApplyShortcuts()
            End If
        End Sub

        Public Sub New(ByVal shortcutControls As ShortcutControlCollection, ByVal forbiddenCharacters As HashSet(Of Char))
            If shortcutControls Is Nothing Then Throw New ArgumentNullException(NameOf(shortcutControls))
            If forbiddenCharacters Is Nothing Then Throw New ArgumentNullException(NameOf(forbiddenCharacters))
            ' The filtered, sorted array is taken once here, so later changes to the collection
            ' are not seen.
            controls = shortcutControls.GetArray()
            myForbiddenCharacters = forbiddenCharacters
        End Sub

        Public Sub StartWork()
            If controls.Length > 0 Then
                workerThread = New Thread(AddressOf DoWork)
                workerThread.Priority = ThreadPriority.Lowest
                workerThread.Name = "ShortcutGeneratorBackgroundWorker.DoWork"
                ' Set before the thread starts, because the search loops run only while the status
                ' is Searching.
                status = WorkerStatus.Searching
                workerThread.Start()
            End If
        End Sub

        Private Sub StopWorker()
            ' Blocks until the thread ends, which includes the retry loop of ApplyShortcuts, then
            ' drops both adapter arrays.
            If workerThread IsNot Nothing Then workerThread.Join()
            controls = New ShortcutControlBase() {}
            bestResultSoFar = New ShortcutControlBase() {}
        End Sub

        Public Sub FinishWork()
            StopWorker()
        End Sub

        Public Sub AbortWork()
            status = WorkerStatus.Aborted
            StopWorker()
        End Sub
    End Class

    ''' <summary>
    ''' Plain list type for the shared registry of generators to abort.
    ''' </summary>
    Private Class ShortcutGeneratorCollection : Inherits List(Of ShortcutGenerator)

    End Class
End Class
