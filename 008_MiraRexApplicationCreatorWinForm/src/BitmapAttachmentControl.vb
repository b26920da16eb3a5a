Imports System.Text
Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.WinForms.Hints
Imports MiraRex.Utilities

''' <summary>
''' Edits a single image attachment of a BitmapAttachmentField and exposes it through IDataControl.
''' The Field property must be assigned before DatabaseValue, because the value setter and the
''' button logic dereference myField and myValue.
''' </summary>
Public Class BitmapAttachmentControl
    Inherits UserControl
    Implements IDataControl

    ''' <summary>
    ''' Raised together with DatabaseValueChanged whenever the stored value is replaced or rotated.
    ''' </summary>
    Public Event ContentChanged As EventHandler Implements IDataControl.ContentChanged

    Protected Sub OnContentChanged()
        RaiseEvent ContentChanged(Me, EventArgs.Empty)
    End Sub

    Public Event DatabaseValueChanged As EventHandler Implements IDataControl.DatabaseValueChanged

    ''' <summary>
    ''' Button states are refreshed before handlers run, so they see controls that already match the
    ''' new value.
    ''' </summary>
    Protected Sub OnDatabaseValueChanged()
        Me.EnableButtons()
        RaiseEvent DatabaseValueChanged(Me, EventArgs.Empty)
    End Sub

    Public Event NoEditChanged As EventHandler Implements IDataControl.NoEditChanged

    Protected Sub OnNoEditChanged()
        RaiseEvent NoEditChanged(Me, EventArgs.Empty)
    End Sub

    ' Attributes to remember the value we are currently
    ' editing, the field object, and our data serialization 
    ' cache.
    Private myField As BitmapAttachmentField
    ''' <summary>
    ''' Every place that replaces or changes myValue also refreshes mySerializedValue, so the cache
    ''' always holds the serialization of myValue. The DatabaseValue getter and the equality checks
    ''' rely on this.
    ''' </summary>
    Private myValue As BitmapAttachmentValue
    Private mySerializedValue() As Byte

    ' Indicates whether editing is disabled.
    Private myNoEdit As Boolean

    ' Tells whether a drag and drop operation would be allowed
    ' with the current settings.
    Private myDragDropAllowed As Boolean

    ' Holds the windows GDI+ image formats keyed by the standard
    ' file extensions.
    Private myImageFormats As New Dictionary(Of String, System.Drawing.Imaging.ImageFormat)

    ''' <summary>
    ''' Declared WithEvents so that setting it to Nothing also detaches the FormClosed handler.
    ''' </summary>
    Private WithEvents myPreviewWindow As BitmapAttachmentPreviewWindow

    ' Remember the parent form.
    Private myParentForm As Form

    ' Hides the forbidden buttons according to the
    ' field's OfferedActions hint property.
    ' Must be invoked after myField has been initialized.
    Private Sub HideForbiddenButtons()
        Dim hint As BitmapAttachmentFieldHint
        Dim offeredActions As BitmapAttachmentFieldOfferedActions

        ' Without a hint, every action except the screenshot is offered.
        hint = myField.Hints.FindFirst(Of BitmapAttachmentFieldHint)()
        If hint Is Nothing Then
            offeredActions = BitmapAttachmentFieldOfferedActions.AllButScreenshot
        Else
            offeredActions = hint.OfferedActions
        End If

        Me.COpen.Visible = (offeredActions And BitmapAttachmentFieldOfferedActions.Import) <> 0
        Me.CSave.Visible = (offeredActions And BitmapAttachmentFieldOfferedActions.Save) <> 0
        Me.CLaunch.Visible = (offeredActions And BitmapAttachmentFieldOfferedActions.Launch) <> 0
        Me.CEdit.Visible = (offeredActions And BitmapAttachmentFieldOfferedActions.Edit) <> 0
        Me.CPreview.Visible = (offeredActions And BitmapAttachmentFieldOfferedActions.Preview) <> 0
        Me.COpenExplorer.Visible = (offeredActions And BitmapAttachmentFieldOfferedActions.Explorer) <> 0
        Me.CCopy.Visible = (offeredActions And BitmapAttachmentFieldOfferedActions.Copy) <> 0
        Me.CPaste.Visible = (offeredActions And BitmapAttachmentFieldOfferedActions.Paste) <> 0
        Me.CPasteScreenshot.Visible = (offeredActions And BitmapAttachmentFieldOfferedActions.Screenshot) <> 0
        Me.CRotateLeft.Visible = (offeredActions And BitmapAttachmentFieldOfferedActions.RotateLeft) <> 0
        Me.CRotateRight.Visible = (offeredActions And BitmapAttachmentFieldOfferedActions.RotateRight) <> 0
        ' Clear is only offered on nullable fields, whatever the hint allows.
        Me.CClear.Visible = Me.myField.IsNullable AndAlso (offeredActions And BitmapAttachmentFieldOfferedActions.Clear) <> 0

        Me.myDragDropAllowed = (offeredActions And BitmapAttachmentFieldOfferedActions.DragAndDrop) <> 0

        ' Write the initial instructions.
        If Me.COpen.Visible Then
            If Me.myDragDropAllowed Then
                Me.CInstructions.Text = "Importieren oder ziehen Sie ein einzelnes Bild aus dem Explorer heraus auf diesen Bereich."
            Else
                Me.CInstructions.Text = "Importieren Sie ein einzelnes Bild."
            End If
        ElseIf Me.myDragDropAllowed Then
            Me.CInstructions.Text = "Ziehen Sie ein einzelnes Bild aus dem Explorer heraus auf diesen Bereich."
        End If
    End Sub

    ' Makes sure that a preview window is opened.
    Private Sub EnsurePreviewIsOpened()
        ' Repeated preview clicks reuse one window instead of opening several.
        If Me.myPreviewWindow Is Nothing Then
            Me.myPreviewWindow = New BitmapAttachmentPreviewWindow()

            ' Set the title of the preview window according to the context.
            If Me.myField.Parent Is Nothing Then
                Me.myPreviewWindow.PersistenceKey = Me.myField.Name
                Me.myPreviewWindow.Text = Me.myField.FriendlyName
            Else
                ' The persistence key is qualified by the parent so same-named fields in different
                ' parents keep separate window settings. For example, parent "Orders" and field
                ' "Photo" give "Orders.Photo".
                Me.myPreviewWindow.PersistenceKey = _
                    Me.myField.Parent.Name & "." & Me.myField.Name
                Me.myPreviewWindow.Text = _
                    Me.myField.Parent.FriendlyName & " - " & _
                    Me.myField.FriendlyName
            End If

            ' Show the window close with the parent form.
            Me.myParentForm = Me.ParentForm
            ' The form is remembered so the handler can later be removed from that same form, even
            ' after ParentForm has changed.
            If Me.myParentForm IsNot Nothing Then
                AddHandler Me.ParentForm.FormClosed, AddressOf Me.ParentFormClosedHandler
            End If

            Me.myPreviewWindow.Show(Me.ParentForm)
        End If
    End Sub

    ' Makes sure that no preview window is opened.
    Private Sub EnsurePreviewIsClosed(ByVal closing As Boolean)
        ' Close raises FormClosed, which re-enters here with closing set to True and clears both
        ' fields. The steps after Close must therefore tolerate them already being Nothing.
        If Me.myPreviewWindow IsNot Nothing Then
            ' When called from the preview's own FormClosed, the window is already closing and is
            ' not closed again.
            If Not closing Then
                ' Make sure the window is already closed.
                Me.myPreviewWindow.Close()
            End If
            ' Free the window object.
            Me.myPreviewWindow = Nothing

            If Me.myParentForm IsNot Nothing Then
                ' Remove the event handler.
                RemoveHandler Me.myParentForm.FormClosed, AddressOf Me.ParentFormClosedHandler
                Me.myParentForm = Nothing
            End If
        End If
    End Sub

    ' Enables buttons if a file has been imported, and disables if if not.
    Private Sub EnableButtons()
        Me.COpen.Enabled = Not Me.NoEdit
        Me.CPaste.Enabled = Me.COpen.Enabled
        Me.CPasteScreenshot.Enabled = Me.COpen.Enabled

        Me.CClear.Enabled = (Not Me.NoEdit) AndAlso _
            (Not Me.myField Is Nothing) AndAlso _
            Me.myField.IsNullable

        Me.CEdit.Enabled = (Not Me.NoEdit) AndAlso _
            (Not Me.myField Is Nothing) AndAlso _
            (Not Me.myValue Is Nothing) AndAlso _
            (Not Me.myValue.IsNull)

        ' Save, preview, launch and copy only need a non-null value. Rotation also needs editing
        ' to be allowed.
        Me.CSave.Enabled = (Not Me.myField Is Nothing) AndAlso (Not Me.myValue.IsNull)
        Me.CPreview.Enabled = Me.CSave.Enabled
        Me.CLaunch.Enabled = Me.CSave.Enabled
        Me.CCopy.Enabled = Me.CSave.Enabled
        Me.CRotateLeft.Enabled = Me.CSave.Enabled And Not Me.NoEdit
        Me.CRotateRight.Enabled = Me.CRotateLeft.Enabled
    End Sub

    ' Launches the current value.
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
    Private Sub Launch()
        Try
            Me.myValue.Launch()
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Anlage aufrufen", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' Clears the value.
    Private Sub Clear()
        ' Non-nullable fields are never cleared. Validation runs before and after, as with the
        ' other value-replacing actions.
        If Me.myField.IsNullable Then
            Me.ParentForm.ValidateChildren()
            Me.DatabaseValue = System.DBNull.Value
            Me.ParentForm.ValidateChildren()
        End If
    End Sub

    ' Edits the current value.
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
    Private Sub Edit()
        Try
            ' Assigning the same object re-serializes it. Events fire only if the edit changed the
            ' bytes.
            Me.myValue.CheckoutAndEdit()
            Me.DatabaseValue = Me.myValue
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Anlage aufrufen", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' Displays the current value.
    Private Sub DisplayValue()
        ' The picture box takes the old value's content before a null value is replaced below.
        Me.CPictureBox.Image = Me.myValue.Content

        If Me.myValue.IsNull Then
            ' Remove the images from the user control and the preview.
            Me.myValue = Me.myField.CreateAttachmentValue()
            Me.mySerializedValue = Me.myValue.Serialize()
            Me.EnsurePreviewIsClosed(False)

            ' Remove the tool tip and the content date.
            Me.CToolTip.SetToolTip(Me.CPictureBox, String.Empty)
            Me.CContentDate.Text = String.Empty
        Else
            If Not Me.myPreviewWindow Is Nothing Then
                ' Put the image into the initial image of the preview.
                Me.myPreviewWindow.Image = Me.myValue.Content
            End If

            ' Display the original file name as a tool tip,
            ' instead of the editor file name.
            Me.CToolTip.SetToolTip(Me.CPictureBox, "Ursprünglicher Dateiname: " & myValue.SourceFileName)

            ' Display the content date.
            Me.CContentDate.Text = Me.myValue.ContentDate.ToString()
            If Me.myValue.CheckoutFileName.Length = 0 Then
                Me.CToolTip.SetToolTip(Me.CContentDate, String.Empty)
            Else
                Me.CContentDate.Text &= " (in Bearbeitung)"
                Me.CToolTip.SetToolTip(Me.CContentDate, "In Bearbeitung als " & Me.myValue.CheckoutFileName)
            End If
        End If

        ' Read after the possible replacement above, so a null value shows the fresh value's
        ' extension.
        Me.CContentType.Text = Me.myValue.ExtensionWithoutDot

        Me.CContentDate.Visible = Not Me.myValue.IsNull
        Me.CContentType.Visible = Not Me.myValue.IsNull
    End Sub

    ' Opens the windows explorer in the user's personal folder.
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
    Private Sub OpenExplorer()
        Try
            System.Diagnostics.Process.Start(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal))
        Catch ex As Exception
            ' Failures here are only logged; the user sees no message.
            Utilities.Logging.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A file that fails to load is reported, and the current value stays.
    ''' </summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
    Private Sub LoadFile(ByVal fileName As String)
        ' Validate to handle any errors from previous operations.
        Me.ParentForm.ValidateChildren()

        ' Create a new checked out copy and load it with the image.
        Dim value As BitmapAttachmentValue = Me.myField.CreateAttachmentValue()
        Try
            value.Load(fileName)
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Anlage laden", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try

        ' Put it into our data source.
        Me.DatabaseValue = value

        ' Validate as well.
        Me.ParentForm.ValidateChildren()
    End Sub

    ' Tells whether the data contains one valid file to be
    ' dropped into this control.
    Private Function IsValidForDragDrop(ByVal data As IDataObject) As Boolean
        ' Checked on DragEnter and again on DragDrop. Only a single existing file whose name the
        ' field accepts for import qualifies, and never while editing is disabled.
        If Not Me.NoEdit AndAlso _
            Me.myDragDropAllowed AndAlso _
            data.GetDataPresent(DataFormats.FileDrop) Then
            Dim fileNames() As String = DirectCast(data.GetData(DataFormats.FileDrop), String())
            If fileNames.Length = 1 Then
                Dim fileName As String = fileNames(0)
                Return IO.File.Exists(fileName) AndAlso _
                    Me.myField.IsFileNameAcceptable(fileName, ActionableFileExtension.ValidActionTypes.Store)
            End If
        End If
        Return False
    End Function

    ' Registers known windows GDI+ imaging formats to the collection.
    Private Function RegisterImageFormats() As Boolean
        ' Returns True only on the first call, which lets CSave_Click build its dialog filter
        ' once. Keys are lowercase and compared case-sensitively.
        If Me.myImageFormats.Count = 0 Then
            Me.myImageFormats.Add("bmp", System.Drawing.Imaging.ImageFormat.Bmp)
            Me.myImageFormats.Add("gif", System.Drawing.Imaging.ImageFormat.Gif)
            Me.myImageFormats.Add("jpg", System.Drawing.Imaging.ImageFormat.Jpeg)
            Me.myImageFormats.Add("jpeg", System.Drawing.Imaging.ImageFormat.Jpeg)
            Me.myImageFormats.Add("png", System.Drawing.Imaging.ImageFormat.Png)
            Me.myImageFormats.Add("tif", System.Drawing.Imaging.ImageFormat.Tiff)
            Me.myImageFormats.Add("tiff", System.Drawing.Imaging.ImageFormat.Tiff)
            Return True
        Else
            Return False
        End If
    End Function

    ' Pastes the contents of the screen into the field.
    Private Sub PasteScreenshot()
        ' Validate to handle any errors from previous operations.
        Me.ParentForm.ValidateChildren()

        ' Create a new checked out copy and load it with the image.
        Dim value As BitmapAttachmentValue = Me.myField.CreateAttachmentValue()

        ' The main form is minimized so it is not captured. Finally restores its state even if the
        ' capture throws.
        Dim form As Form = ApplicationCompleter.DefaultApplicationCompleter.MainForm
        Dim formState As FormWindowState = form.WindowState
        Try
            ' Minimize the form and wait a moment for this to take affect.
            form.WindowState = FormWindowState.Minimized
            ' Blocks the UI thread for 1.5 seconds to give the minimize time to take effect.
            System.Threading.Thread.Sleep(1500)

            ' Paste the screenshot.
            value.PasteScreenshot(Screen.PrimaryScreen.Bounds)
        Finally
            ' Restore the original state of the main form.
            form.WindowState = formState
        End Try

        ' Put it into our data source.
        Me.DatabaseValue = value

        ' Validate as well.
        Me.ParentForm.ValidateChildren()
    End Sub
    ' Pastes the contents of the clipboard into the field.
    Private Sub PasteFromClipboard(ByVal pasteTransparentBitmapOnWhiteBackground As Boolean, ByVal trimWhitBorder As Boolean)
        ' Validate to handle any errors from previous operations.
        Me.ParentForm.ValidateChildren()

        ' Create a new checked out copy and load it with the image.
        Dim value As BitmapAttachmentValue = Me.myField.CreateAttachmentValue()
        If value.PasteFromClipboard(pasteTransparentBitmapOnWhiteBackground, trimWhitBorder) Then
            ' Put it into our data source.
            Me.DatabaseValue = value

            ' Validate as well.
            Me.ParentForm.ValidateChildren()
        Else
            ' When the clipboard gives no image, the previous value is kept unchanged.
            Beep()
        End If
    End Sub

    Private Sub ParentFormClosedHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        If Me.myParentForm IsNot Nothing Then
            ' Remove the event handler.
            RemoveHandler Me.myParentForm.FormClosed, AddressOf Me.ParentFormClosedHandler
            Me.myParentForm = Nothing
        End If
        Me.EnsurePreviewIsClosed(False)
    End Sub
    ''' <summary>
    ''' Closing on parent change keeps the preview from staying attached to a form the control has
    ''' left.
    ''' </summary>
    Private Sub BitmapAttachmentControl_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ParentChanged
        ' Close the preview window if something changes in the parents of this control.
        ' This is especially important to move the control from one main window
        ' to the other without touching the preview.
        Me.EnsurePreviewIsClosed(False)
    End Sub

    Private Sub BitmapAttachmentControl_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.EnabledChanged
        Me.EnableButtons()
    End Sub

    Private Sub COpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles COpen.Click
        Dim filter As New StringBuilder()
        Dim imageFileExtensions As System.Collections.Specialized.StringCollection = Me.myField.GetAcceptableExtensionsWithoutDot(ActionableFileExtension.ValidActionTypes.Store)
        Dim first As Boolean

        ' Build the file filter to contain only file types that
        ' are acceptable for import.
        filter.Append("Bilddateien (*.")
        first = True
        For Each fileExtension As String In imageFileExtensions
            If first Then
                first = False
            Else
                filter.Append(", *.")
            End If
            filter.Append(fileExtension)
        Next
        filter.Append(")|*.")
        first = True
        For Each fileExtension As String In imageFileExtensions
            If first Then
                first = False
            Else
                filter.Append(";*.")
            End If
            filter.Append(fileExtension)
        Next
        filter.Append("|Alle Dateien (*.*)|*.*")

        ' Then set and show the file dialog.
        Me.COpenFileDialog.Filter = filter.ToString()
        If Me.COpenFileDialog.ShowDialog(Me.ParentForm) = DialogResult.OK Then
            Me.LoadFile(Me.COpenFileDialog.FileName)
        End If
    End Sub

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
    Private Sub CSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CSave.Click
        If Me.RegisterImageFormats() Then
            ' If we filled the hash table for the first time,
            ' create the save file dialog filter now.
            Dim filter As New StringBuilder()
            ' Filter indexes are 1-based. With import extensions jpg and png and a png value, the
            ' filter is "JPG-Dateien|*.jpg|PNG-Dateien|*.png" and the index is 2. Import
            ' extensions without a GDI+ format are left out.
            Dim filterIndex As Integer = 1
            Dim index As Integer = -1
            For Each fileExtension As String In Me.myField.GetAcceptableExtensionsWithoutDot(ActionableFileExtension.ValidActionTypes.Store)
                If myImageFormats.ContainsKey(fileExtension) Then
                    If filter.Length > 0 Then
                        filter.Append("|"c)
                    End If
                    filter.Append(fileExtension.ToUpper())
                    filter.Append("-Dateien|*.")
                    filter.Append(fileExtension)
                    ' The index < 0 check keeps the first match.
                    If fileExtension = Me.myValue.ExtensionWithoutDot And index < 0 Then
                        index = filterIndex
                    End If
                    filterIndex += 1
                End If
            Next
            Me.CSaveFileDialog.Filter = filter.ToString()

            ' Preselect the current file format only the first time.
            If index > 0 Then
                Me.CSaveFileDialog.FilterIndex = index
            End If
        End If

        ' But always preset the current file name without path.
        If Not Me.myValue Is Nothing AndAlso Not Me.myValue.IsNull Then
            Me.CSaveFileDialog.FileName = IO.Path.GetFileName(Me.myValue.SourceFileName)
        End If

        ' Now show the dialog.
        If Me.CSaveFileDialog.ShowDialog(Me) = DialogResult.OK Then
            ' Locate the right format in the image formats hash table using
            ' the selected extension, the remaining conversions is performed by
            ' the saving function itself.
            Dim saveExtension As String = IO.Path.GetExtension(CSaveFileDialog.FileName).Substring(1).ToLower()
            If myImageFormats.ContainsKey(saveExtension) Then
                ' Try to save and inform the user if something goes wrong.
                Try
                    Me.ParentForm.UseWaitCursor = True
                    Me.myValue.Content.Save(CSaveFileDialog.FileName, myImageFormats(saveExtension))
                Catch ex As Exception
                    ' The wait cursor is reset before the message box so it is not shown while the
                    ' message is open.
                    Me.ParentForm.UseWaitCursor = False
                    MessageBox.Show(Me, "Die Datei konnte nicht gespeichert werden: " & ex.Message, "Anlage speichern", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    Me.ParentForm.UseWaitCursor = False
                End Try
            Else
                ' Inform the user if he selected a format which we cannot handle.
                MessageBox.Show(Me, "Sie müssen eine der angebotenen Dateinamenserweiterungen verwenden.", "Anlage speichern", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
    End Sub

    Private Sub CLaunch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CLaunch.Click
        Me.Launch()
    End Sub

    Private Sub CEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CEdit.Click
        Me.Edit()
    End Sub

    Private Sub CPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CPreview.Click
        Me.EnsurePreviewIsOpened()
        Me.myPreviewWindow.Image = myValue.Content
    End Sub
    Private Sub CCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CCopy.Click
        Me.myValue.CopyToClipboard()
    End Sub
    Private Sub CPaste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CPaste.Click
        ' Ctrl pastes a transparent image on a white background. Shift trims the white border.
        Dim pressedModifiers As Keys = ModifierKeys
        Me.PasteFromClipboard((pressedModifiers And Keys.Control) = Keys.Control, _
            (pressedModifiers And Keys.Shift) = Keys.Shift)
    End Sub
    Private Sub CPasteScreenshot_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CPasteScreenshot.Click
        Me.PasteScreenshot()
    End Sub

    Private Sub CRotateLeft_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CRotateLeft.Click
        Me.myValue.RotateLeft()
        ' The cache is refreshed before the events so handlers reading DatabaseValue get the
        ' rotated bytes.
        Me.mySerializedValue = Me.myValue.Serialize()
        Me.OnContentChanged()
        Me.OnDatabaseValueChanged()
        Me.DisplayValue()
    End Sub

    Private Sub CRotateRight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CRotateRight.Click
        Me.myValue.RotateRight()
        Me.mySerializedValue = Me.myValue.Serialize()
        Me.OnContentChanged()
        Me.OnDatabaseValueChanged()
        Me.DisplayValue()
    End Sub

    Private Sub CClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CClear.Click
        Me.Clear()
    End Sub

    Private Sub myPreviewWindow_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles myPreviewWindow.FormClosed
        ' Make sure this object of the preview window is killed as soon as
        ' it is closed by the user.
        Me.EnsurePreviewIsClosed(True)
    End Sub

    Private Sub ImageAttachmentControl_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        If Me.IsValidForDragDrop(e.Data) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub ImageAttachmentControl_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        If Me.IsValidForDragDrop(e.Data) Then
            e.Effect = DragDropEffects.Copy
            ' IsValidForDragDrop guaranteed exactly one file name.
            Me.LoadFile(DirectCast(e.Data.GetData(DataFormats.FileDrop), String())(0))
        End If
    End Sub

    Private Sub CPictureBox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CPictureBox.DoubleClick
        Me.Launch()
    End Sub

    Private Sub COpenExplorer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles COpenExplorer.Click
        Me.OpenExplorer()
    End Sub

#Region "IDataControl Implementation"

    Public Property DatabaseValue() As Object Implements IDataControl.DatabaseValue
        Get
            ' An absent or null value is reported as DBNull, never as an empty byte array.
            If Me.myValue Is Nothing OrElse Me.myValue.IsNull Then
                Return System.DBNull.Value
            Else
                Return Me.mySerializedValue
            End If
        End Get
        Set(ByVal value As Object)
            If value Is Nothing OrElse Convert.IsDBNull(value) Then
                ' Nothing and DBNull both clear the value. Nothing is raised if the value is
                ' already null.
                If Not Me.myValue.IsNull Then
                    Me.myValue = Me.myField.CreateAttachmentValue()
                    Me.mySerializedValue = Me.myValue.Serialize()
                    Me.OnContentChanged()
                    Me.OnDatabaseValueChanged()
                    Me.DisplayValue()
                End If
            ElseIf TypeOf value Is BitmapAttachmentValue Then
                ' Check against the current cache so that we don't bog 
                ' down with repainting messages.
                Dim assignedSerializedValue() As Byte = _
                    DirectCast(value, BitmapAttachmentValue).Serialize()
                If Not AttachmentValueBase.IsSerializedValueEqual( _
                    Me.mySerializedValue, assignedSerializedValue) Then
                    Me.myValue = DirectCast(value, BitmapAttachmentValue)
                    Me.mySerializedValue = assignedSerializedValue
                    Me.OnContentChanged()
                    Me.OnDatabaseValueChanged()
                    Me.DisplayValue()
                End If
            Else    ' Assume byte array otherwise.
                ' Only display ourself again if necessary.
                If Not AttachmentValueBase.IsSerializedValueEqual( _
                    Me.mySerializedValue, DirectCast(value, Byte())) Then
                    Me.myValue = Me.myField.CreateAttachmentValue()
                    Me.myValue.Deserialize(DirectCast(value, Byte()))
                    Me.mySerializedValue = DirectCast(value, Byte())
                    Me.OnContentChanged()
                    Me.OnDatabaseValueChanged()
                    Me.DisplayValue()
                End If
            End If
        End Set
    End Property

    Public Property Field() As Field Implements IDataControl.Field
        Get
            Return Me.myField
        End Get
        Set(ByVal value As Field)
            ' Nothing also fails this test and throws. Assigning a field discards the current
            ' value without raising change events, and myField is set first because
            ' HideForbiddenButtons reads it.
            If TypeOf value Is BitmapAttachmentField Then
                Me.myField = DirectCast(value, BitmapAttachmentField)
                Me.myValue = Me.myField.CreateAttachmentValue
                Me.mySerializedValue = Me.myValue.Serialize
                Me.HideForbiddenButtons()
                Me.EnableButtons()
                ' Drag and drop is turned off when the field belongs to a BitmapAttachmentTable.
                Me.AllowDrop = Not (TypeOf value.Parent Is TableTypes.BitmapAttachmentTable)
                If Not Me.AllowDrop Then
                    Me.CInstructions.Text = "Importieren oder ziehen Sie ein oder mehrere Bilder oder Ordner aus dem Explorer heraus auf diesen Bereich."
                End If
            Else
                Throw New ArgumentException("Field must be a BitmapAttachmentField.", "Field")
            End If
        End Set
    End Property

    Public Property NoEdit() As Boolean Implements IDataControl.NoEdit
        Get
            Return Me.myNoEdit
        End Get
        Set(ByVal value As Boolean)
            ' NoEditChanged is raised only on an actual change.
            If value <> Me.myNoEdit Then
                Me.myNoEdit = value
                Me.EnableButtons()
                Me.OnNoEditChanged()
            End If
        End Set
    End Property

#End Region

End Class
