''' <summary>Klasse für File- und Foldernamen, die optional einen Ordner im Explorer anzeigen kann.</summary>
Partial Public Class FileNameBox
  Implements IFullySelectableControl


#Region " Constants "


  ''' <summary>Defines, if and how a FileNameBox is used.</summary>
  Public Enum FileMode
    Open
    Save
    FindFolder
  End Enum


#End Region

#Region " Events "


  ''' <summary>Is raised, when the Text property of the file text box is changed.</summary>
  ''' <remarks>Use this event rather than TextChanged to get immediate updates.</remarks>
  Public Event FileNameChanged As EventHandler


  ''' <summary>Raises the FileNameChanged event.</summary>
  Protected Sub OnFileNameChanged()
    RaiseEvent FileNameChanged(Me, EventArgs.Empty)
  End Sub


  ''' <summary>Is raised, when the Text property of the file text box is changed.</summary>
  ''' <remarks>Use this event rather than TextChanged to get immediate updates.</remarks>
  Public Event DBFileNameChanged As EventHandler


  ''' <summary>Raises the DBFileNameChanged event.</summary>
  Protected Sub OnDBFileNameChanged()
    RaiseEvent DBFileNameChanged(Me, EventArgs.Empty)
  End Sub


  ''' <summary>Is raised, when the Mode property of the file text box is changed.</summary>
  Public Event ModeChanged As EventHandler


  ''' <summary>Raises the ModeChanged event.</summary>
  Protected Sub OnModeChanged()
    RaiseEvent ModeChanged(Me, EventArgs.Empty)
  End Sub


  ''' <summary>Raises the change events depending on the current state of the control.</summary>
  ''' <remarks>Call this method from derived classes</remarks>
  <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate")>
  Protected Overridable Sub RaiseChangeEvents()
    OnFileNameChanged()
    OnDBFileNameChanged()
  End Sub


#End Region

#Region " Properties "


#Region " Functional properties "


  ''' <summary>Specifies if and how a FileNameBox is used.</summary>
  Private myMode As FileMode = FileMode.Open


  ''' <summary>Specifies if and how a FileNameBox is used.</summary>
  Public Property Mode() As FileMode
    Get
      Return myMode
    End Get
    Set(ByVal Value As FileMode)
      myMode = Value
      ' FindFolder leaves SearchSymbol as it was.
      Select Case myMode
        Case FileMode.Open
          SearchSymbol = ReferenceBox.SearchSymbolStyle.Open
        Case FileMode.Save
          SearchSymbol = ReferenceBox.SearchSymbolStyle.Save
      End Select
      ' This is raised even when the mode did not change.
      OnModeChanged()
    End Set
  End Property


  ''' <summary>The name of the selected file or folder.</summary>
  ''' <remarks>Use DBFileName to project DBNull, if cFileName.Text = string.empty</remarks>
  Public Property FileName() As String
    Get
      Return cFileName.Text
    End Get
    Set(ByVal value As String)
      ' A changed text already raises both events through cFileName_TextChanged, so a new value
      ' raises them twice. An unchanged value raises them once.
      cFileName.Text = value
      RaiseChangeEvents()
    End Set
  End Property


  ''' <summary>You can get or set the FileName also as DBNull if cFileName.Text = string.empty.</summary>
  Public Property DBFileName() As Object
    Get
      ' Only an empty string maps to DBNull. Whitespace is returned as text.
      If cFileName.Text.Length = 0 Then
        Return DBNull.Value
      Else
        Return cFileName.Text
      End If
    End Get
    Set(ByVal Value As Object)
      If Convert.IsDBNull(Value) Then
        FileName = String.Empty
      Else
        FileName = CType(Value, String)
      End If
    End Set
  End Property


  ''' <summary>Specifies if the name of the selected file or folder will raise an exception when a nonexistent file or folder is selected. These properties are for the purpose of our file and folder selection. Of course, only one is usefull for one Instance.</summary>
  Public Property CheckFileExists() As Boolean
    Get
      Return cOpenFileDialog.CheckFileExists
    End Get
    Set(ByVal value As Boolean)
      ' Both dialogs get the same setting, and the getter reads it from the open dialog. The same
      ' holds for the properties below.
      cOpenFileDialog.CheckFileExists = value
      cSaveFileDialog.CheckFileExists = value
    End Set
  End Property


  ''' <summary>Specifies if the name of the selected file or folder will raise an exception when a nonexistent folder of a selected file or folder is selected. These properties are for the purpose of our file and folder selection. Of course, only one is usefull for one Instance.</summary>
  Public Property CheckPathExists() As Boolean
    Get
      Return cOpenFileDialog.CheckPathExists
    End Get
    Set(ByVal value As Boolean)
      cOpenFileDialog.CheckPathExists = value
      cSaveFileDialog.CheckPathExists = value
    End Set
  End Property


  ''' <summary>Specifies if the name of the selected file will be checked if it does not exist. This properties is for the purpose of our file and folder selection (Save).</summary>
  Public Property OverwritePrompt() As Boolean
    Get
      Return cSaveFileDialog.OverwritePrompt
    End Get
    Set(ByVal Value As Boolean)
      cSaveFileDialog.OverwritePrompt = Value
    End Set
  End Property


  ''' <summary>The filter associated with the dialog.</summary>
  Public Property Filter() As String
    Get
      Return cOpenFileDialog.Filter
    End Get
    Set(ByVal Value As String)
      cOpenFileDialog.Filter = Value
      cSaveFileDialog.Filter = Value
    End Set
  End Property


  ''' <summary>The initial directory displayed by the file dialog.</summary>
  Public Property InitialDirectory() As String
    Get
      Return cOpenFileDialog.InitialDirectory
    End Get
    Set(ByVal Value As String)
      cOpenFileDialog.InitialDirectory = Value
      cSaveFileDialog.InitialDirectory = Value
    End Set
  End Property


  ''' <summary>The file dialogs title.</summary>
  Public Property BrowseDialogTitle() As String
    Get
      Return cOpenFileDialog.Title
    End Get
    Set(ByVal Value As String)
      cOpenFileDialog.Title = Value
      cSaveFileDialog.Title = Value
    End Set
  End Property


#End Region

#End Region

#Region " Methods "


  ''' <summary>Opens the appropriate dialog for the current mode and writes the result into FileName.</summary>
  Public Overridable Sub Search()
    ' The dialog opens only while the search button is enabled. The text is selected in either
    ' case.
    If cSearch.Enabled Then
      Select Case myMode
        Case FileMode.Open
          If cOpenFileDialog.ShowDialog(ParentForm) = Windows.Forms.DialogResult.OK Then
            FileName = cOpenFileDialog.FileName
          End If
        Case FileMode.Save
          If cSaveFileDialog.ShowDialog(ParentForm) = Windows.Forms.DialogResult.OK Then
            ' Filter pairs are "text|pattern", and FilterIndex is one-based, so FilterIndex * 2 -
            ' 1 picks the pattern. Example: "Text|*.txt|All|*.*" with FilterIndex 2 gives index 3,
            ' "*.*". Save mode therefore needs a non-empty Filter.
            FileName = Utilities.Path.SupplementFileNameWithExtension(cSaveFileDialog.FileName, Filter.Split("|"c)(cSaveFileDialog.FilterIndex * 2 - 1))
          End If
        Case FileMode.FindFolder
          If cFolderBrowserDialog.ShowDialog(ParentForm) = Windows.Forms.DialogResult.OK Then
            FileName = cFolderBrowserDialog.SelectedPath
          End If
      End Select

      FocusDefaultSubControl()
    End If

    SelectFullContent()
  End Sub


  ''' <summary>Sets DBFileName to DBNull.Value and selects the content.</summary>
  Public Overridable Sub Clear()
    DBFileName = DBNull.Value
    SelectFullContent()
  End Sub


  ''' <summary>Browses the folder of FileName.Text, after checking if cFileName.Text is not empty and the folder exists. When the folder does not exist, a messagebox displayes a corresponding message.</summary>
  Public Overridable Sub Browse()
    Dim Folder As String

    If BrowseEnabled And BrowseIsPossible Then
      Cursor = Windows.Forms.Cursors.WaitCursor

      Try
        ' In FindFolder mode the text itself is the folder. In the other modes it is a file, and
        ' its directory is used.
        If myMode = FileMode.FindFolder Then
          Folder = cFileName.Text
        Else
          Folder = IO.Path.GetDirectoryName(cFileName.Text)
          'Wenn die Datei nicht mit ihrem Pfad angegeben wurde, kann es sein,
          'dass nun Folder NULL ist.
        End If

        If Not String.IsNullOrEmpty(Folder) AndAlso IO.Directory.Exists(Folder) Then
          ' Starting a folder path opens it in the Windows shell.
          System.Diagnostics.Process.Start(Folder)
        Else
          ' The wait cursor is reset before the message box, so it is not shown while the box
          ' waits.
          Cursor = Windows.Forms.Cursors.Default
          MessageBox.Show("Dieser Ordner existiert nicht, oder es kann nicht darauf zugegriffen werden.", Windows.Forms.Application.ProductName,
                          MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

      Finally
        ' This runs even if Process.Start throws, so the cursor and focus are always restored.
        Cursor = Windows.Forms.Cursors.Default
        FocusDefaultSubControl()
      End Try
    End If

    SelectFullContent()
  End Sub


#End Region

#Region " Constructor "


  ''' <summary>Creates a new FileNameBox.</summary>
  Public Sub New()
    MyBase.New()

    InitializeComponent()
  End Sub


#End Region

#Region " Search "


  ''' <summary>Opens the search dialog.</summary>
  Private Sub FileNameBox_SearchClicked(ByVal sender As Object, ByVal e As EventArgs) Handles Me.SearchClicked
    Search()
  End Sub


#End Region

#Region " Clear Button "


  ''' <summary>Reset to nothing.</summary>
  Private Sub FileNameBox_ClearClicked(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ClearClicked
    Clear()
    SelectFullContent()
  End Sub


#End Region

#Region " Browse "


  ''' <summary>Browses the folder of FileName.Text, after checking if cFileName.Text is not empty and the folder exists. When the folder does not exist, a messagebox displayes a corresponding message.</summary>
  Private Sub FileNameBox_BrowseClicked(ByVal sender As Object, ByVal e As EventArgs) Handles Me.BrowseClicked
    Browse()
  End Sub


#End Region

#Region " Drag Files "


  ''' <summary>Inits a drag and drop process.</summary>
  Private Sub FileNameBox_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragEnter
    ' Only file drops get the Copy effect. Other data keeps None, so DragDrop is not raised for
    ' it.
    If e.Data.GetDataPresent(DataFormats.FileDrop) Then
      e.Effect = DragDropEffects.Copy
    End If
  End Sub


  ''' <summary>Accepts drag and drop.</summary>
  Private Sub FileNameBox_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragDrop
    If e.Data.GetDataPresent(DataFormats.FileDrop) Then
      e.Effect = DragDropEffects.Copy

      ' Only the first dropped path is used. The GetDataPresent check above guarantees the
      ' String() cast.
      FileName = CType(e.Data.GetData(DataFormats.FileDrop), String())(0)

      FocusDefaultSubControl()
    End If
  End Sub


#End Region

#Region " Shortcuts und Return Key "


  ''' <summary>Is set when the shortcut key is pressed and disables KeyPress (i.e. that typing into the adjacent text box is prevented).</summary>
  Private keyDownWasHandled As Boolean


  ''' <summary>Handles CTRL+O and CTRL+E.</summary>
  Private Sub cFileName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cFileName.KeyDown
    ' The flag is reset on every key down, so only the key press that follows a handled shortcut
    ' is swallowed.
    keyDownWasHandled = False

    ' A shortcut is Ctrl alone, without Alt or Shift. Ctrl+O only works while search is enabled,
    ' and Ctrl+E while browse is enabled.
    If e.Control And Not (e.Alt Or e.Shift) Then
      If e.KeyCode = Keys.O And cSearch.Enabled Then
        keyDownWasHandled = True
        e.Handled = True
        Search()

      ElseIf e.KeyCode = Keys.E And cBrowse.Enabled Then
        keyDownWasHandled = True
        e.Handled = True
        Browse()
      End If
    End If
  End Sub


  ''' <summary>Makes sure handled shortcut keys are not typed into the text box.</summary>
  Private Sub cFileName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cFileName.KeyPress
    e.Handled = keyDownWasHandled
  End Sub


#End Region

#Region " Analyze entered Search Path "


  ''' <summary>De- or Activates the browse button.</summary>
  Private Sub cFileName_TextChanged(sender As Object, e As EventArgs) Handles cFileName.TextChanged
    ' Whitespace-only text counts as empty for browsing.
    BrowseIsPossible = cFileName.Text.Trim.Length > 0
    ' This runs on every keystroke, so both change events fire for each edit.
    RaiseChangeEvents()
  End Sub


#End Region

#Region " IFullySelectableControl "


  ''' <summary>Selects the full content of the control.</summary>
  Public Sub SelectFullContent() Implements IFullySelectableControl.SelectFullContent
    cFileName.Focus()
    cFileName.SelectAll()
  End Sub


#End Region

End Class
