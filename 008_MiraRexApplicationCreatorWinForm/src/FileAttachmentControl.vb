' A Windows Forms user control that edits one file-attachment field, showing the attachment's
' name, icon, content date and type. It keeps the field definition, the current attachment value
' object and that value's serialized bytes side by side. The Field property must be set before
' anything else, because most methods read myField. Opening a file, dropping a file, clearing and
' editing all hand their result to the DatabaseValue setter. That setter compares serialized
' bytes, raises the change events and redraws. Save and launch only read the current value.
Imports System.Text
Imports System.IO
Imports MiraRex.WinForms.Controls
Imports MiraRex.WinForms.StandardForms
Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.FieldTypes

Public Class FileAttachmentControl
    Implements IDataControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region " IDataControl "

    Public Event ContentChanged As EventHandler Implements IDataControl.ContentChanged
    Protected Sub OnContentChanged()
        RaiseEvent ContentChanged(Me, EventArgs.Empty)
    End Sub

    Public Event DatabaseValueChanged As EventHandler Implements IDataControl.DatabaseValueChanged
    Protected Sub OnDatabaseValueChanged()
        EnableButtons()
        RaiseEvent DatabaseValueChanged(Me, EventArgs.Empty)
    End Sub

    Public Event NoEditChanged As EventHandler Implements IDataControl.NoEditChanged
    Protected Sub OnNoEditChanged()
        RaiseEvent NoEditChanged(Me, EventArgs.Empty)
    End Sub

#End Region

#Region " Member fields "

    ''' <summary>
    ''' Set only through the Field property, which rejects anything but a FileAttachmentField.
    ''' </summary>
    Private myField As FileAttachmentField
    Private myValue As FileAttachmentValue
    ''' <summary>
    ''' Kept in step with myValue by every assignment to it. The DatabaseValue getter returns these
    ''' bytes, and the setter compares incoming values against them.
    ''' </summary>
    Private mySerializedValue As Byte()
    Private myNoEdit As Boolean

#End Region

#Region " Methods "

    ''' <summary>
    ''' Recomputed whenever NoEdit, Enabled, the field or the value changes. Save and Launch ignore
    ''' NoEdit because they never alter the value. Clear additionally needs a nullable field, and
    ''' Edit needs a non-empty value.
    ''' </summary>
    Private Sub EnableButtons()
        COpen.Enabled = Not NoEdit
        CClear.Enabled = Not NoEdit _
            AndAlso myField IsNot Nothing _
            AndAlso myField.IsNullable
        CEdit.Enabled = Not NoEdit _
            AndAlso myField IsNot Nothing _
            AndAlso myValue IsNot Nothing _
            AndAlso Not myValue.IsNull
        CSave.Enabled = myField IsNot Nothing _
            AndAlso Not myValue.IsNull
        CLaunch.Enabled = CSave.Enabled
    End Sub

    ''' <summary>
    ''' Does nothing for non-nullable fields. Like LoadFile, it validates the parent form's children
    ''' before and after routing DBNull through DatabaseValue, so the usual change events fire.
    ''' </summary>
    Private Sub Clear()
        If myField.IsNullable Then
            ParentForm.ValidateChildren()
            DatabaseValue = DBNull.Value
            ParentForm.ValidateChildren()
        End If
    End Sub

    ''' <summary>
    ''' An empty or missing value is first replaced by a fresh empty value from the field, so the
    ''' labels below can read its properties. An icon larger than the picture box in either
    ''' dimension is zoomed, otherwise centered. For example, a 48x48 icon in a 32x32 client area
    ''' uses Zoom. The type label is the uppercased extension plus "-Datei", so "pdf" gives
    ''' "PDF-Datei".
    ''' </summary>
    Private Sub DisplayValue()
        If (myValue Is Nothing) OrElse (myValue.IsNull) Then
            myValue = myField.CreateAttachmentValue()
            mySerializedValue = myValue.Serialize()
        End If

        CFileName.Text = Path.GetFileNameWithoutExtension(myValue.SourceFileName)
        If myValue.SourceFileName.Length = 0 Then
            CPictureBox.Image = Nothing
        Else
            CPictureBox.Image = myValue.Icon
            If myValue.Icon IsNot Nothing Then
                If (CPictureBox.Image.Width > CPictureBox.ClientRectangle.Width) _
                        OrElse (CPictureBox.Image.Height > CPictureBox.ClientRectangle.Height) _
                        Then
                    CPictureBox.SizeMode = PictureBoxSizeMode.Zoom
                Else
                    CPictureBox.SizeMode = PictureBoxSizeMode.CenterImage
                End If
            End If
        End If
        If myValue.IsNull Then
            CToolTip.SetToolTip(CPictureBox, String.Empty)
            CContentDate.Text = String.Empty
        Else
            CToolTip.SetToolTip(CPictureBox, "Ursprünglicher Dateiname: " + myValue.SourceFileName)
            CContentDate.Text = myValue.ContentDate.ToString()
            ' A non-empty checkout file name means the attachment is currently out for editing.
            ' That is flagged in the date text and its tooltip.
            If myValue.CheckoutFileName.Length = 0 Then
                CToolTip.SetToolTip(CContentDate, String.Empty)
            Else
                CContentDate.Text += " (in Bearbeitung)"
                CToolTip.SetToolTip(CContentDate, "In Bearbeitung als " + myValue.CheckoutFileName)
            End If
        End If
        CContentType.Text = myValue.ExtensionWithoutDot.ToUpper + "-Datei"
        CFileName.Visible = Not myValue.IsNull
        CContentDate.Visible = Not myValue.IsNull
        CContentType.Visible = Not myValue.IsNull
    End Sub
    ''' <summary>
    ''' Starts the user's Personal folder through the shell, which opens it in the default folder
    ''' viewer.
    ''' </summary>
    Private Sub OpenExplorer()
        Process.Start(Environment.GetFolderPath(Environment.SpecialFolder.Personal))
    End Sub

    <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
    Private Sub LoadFile(ByVal fileName As String)
        ParentForm.ValidateChildren()
        Dim v As FileAttachmentValue = myField.CreateAttachmentValue()
        Try
            v.Load(fileName)
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Anlage laden", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try
        DatabaseValue = v
        ParentForm.ValidateChildren()
    End Sub

    <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
    Private Sub Launch()
        Try
            myValue.Launch()
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Anlage aufrufen", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
    Private Sub Edit()
        Try
            myValue.CheckoutAndEdit()
            DatabaseValue = myValue
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Anlage aufrufen", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Accepts only when the control is editable and exactly one existing file is offered. The file
    ''' name must also be acceptable for storing in the field. Two or more dropped files are
    ''' rejected.
    ''' </summary>
    Private Function IsValidForDragDrop(ByVal data As IDataObject) As Boolean
        If Not NoEdit AndAlso data.GetDataPresent(DataFormats.FileDrop) Then
            Dim fileNames() As String = data.GetData(DataFormats.FileDrop)
            If fileNames.Length = 1 Then
                Dim fileName As String = fileNames(0)
                Return File.Exists(fileName) AndAlso myField.IsFileNameAcceptable(fileName, ActionableFileExtension.ValidActionTypes.Store)
            End If
        End If
        Return False
    End Function

#End Region

    Private Sub FileAttachmentControl_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.EnabledChanged
        EnableButtons()
    End Sub

    ''' <summary>
    ''' Builds a filter from the field's storable extensions. For pdf and doc the result is
    ''' "Dateianlagen (*.pdf, *.doc)|*.pdf;*.doc". The first loop writes the comma-separated display
    ''' text, and the second writes the semicolon-separated patterns.
    ''' </summary>
    Private Sub COpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles COpen.Click
        Dim filter As New StringBuilder
        Dim first As Boolean
        Dim acceptableExtensions As Specialized.StringCollection = myField.GetAcceptableExtensionsWithoutDot(ActionableFileExtension.ValidActionTypes.Store)

        filter.Append("Dateianlagen (*.")
        first = True
        For Each ext As String In acceptableExtensions
            If first Then
                first = False
            Else
                filter.Append(", *.")
            End If
            filter.Append(ext)
        Next
        filter.Append(")|*.")
        first = True
        For Each ext As String In acceptableExtensions
            If first Then
                first = False
            Else
                filter.Append(";*.")
            End If
            filter.Append(ext)
        Next

        COpenFileDialog.Filter = filter.ToString
        If COpenFileDialog.ShowDialog(ParentForm) = DialogResult.OK Then
            LoadFile(COpenFileDialog.FileName)
        End If
    End Sub

    <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
    Private Sub CSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CSave.Click
        CSaveFileDialog.Filter = _
            String.Format("{0}-Dateien|*.{1}", _
                myValue.ExtensionWithoutDot.ToUpper, myValue.ExtensionWithoutDot)
        CSaveFileDialog.FilterIndex = 1
        If myValue IsNot Nothing AndAlso Not myValue.IsNull Then
            CSaveFileDialog.FileName = Path.GetFileName(myValue.SourceFileName)
        End If

        If CSaveFileDialog.ShowDialog(Me) = DialogResult.OK Then
            ' Saves only when the chosen extension, lowercased, equals the value's dotted
            ' extension; otherwise a warning is shown instead. The wait cursor is cleared both in
            ' the catch and in the finally block.
            If myValue.DottedExtension = Path.GetExtension(CSaveFileDialog.FileName).ToLower Then
                Try
                    Try
                        ParentForm.UseWaitCursor = True
                        myValue.Save(CSaveFileDialog.FileName)
                    Catch ex As Exception
                        ParentForm.UseWaitCursor = False
                        MessageBox.Show(Me, "Die Datei konnte nicht gespeichert werden: " & ex.Message, "Anlage speichern", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                Finally
                    ParentForm.UseWaitCursor = False
                End Try
            Else
                MessageBox.Show(Me, "Sie müssen die angebotene Dateinamenserweiterungen verwenden.", "Anlage speichern", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If
    End Sub

    Private Sub CLaunch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CLaunch.Click
        Launch()
    End Sub

    Private Sub CEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CEdit.Click
        Edit()
    End Sub

    Private Sub CClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CClear.Click
        Clear()
    End Sub

    Private Sub COpenExplorer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles COpenExplorer.Click
        OpenExplorer()
    End Sub

    ''' <summary>
    ''' Sets the Copy effect only for drops IsValidForDragDrop accepts, and DragDrop checks the data
    ''' again before loading.
    ''' </summary>
    Private Sub ImageAttachmentControl_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        If IsValidForDragDrop(e.Data) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub ImageAttachmentControl_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        If IsValidForDragDrop(e.Data) Then
            e.Effect = DragDropEffects.Copy
            Dim fileNames() As String = e.Data.GetData(DataFormats.FileDrop)
            LoadFile(fileNames(0))
        End If
    End Sub

    Private Sub CPictureBox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CPictureBox.DoubleClick
        Launch()
    End Sub


#Region " IDataControl Members "

    ''' <summary>
    ''' The getter returns DBNull for a missing or empty value and the cached bytes otherwise. The
    ''' setter takes Nothing or DBNull, a FileAttachmentValue, or anything else cast as a Byte array
    ''' and deserialized. Input equal to the stored state raises no events. A real change raises
    ''' ContentChanged, then DatabaseValueChanged, which also refreshes the buttons, and then
    ''' redraws.
    ''' </summary>
    Public Property DatabaseValue() As Object Implements IDataControl.DatabaseValue
        Get
            If (myValue Is Nothing) OrElse (myValue.IsNull) Then
                Return DBNull.Value
            Else
                Return mySerializedValue
            End If
        End Get
        Set(ByVal value As Object)
            If (value Is Nothing) OrElse Convert.IsDBNull(value) Then
                If Not myValue.IsNull Then
                    myValue = myField.CreateAttachmentValue()
                    mySerializedValue = myValue.Serialize()
                    OnContentChanged()
                    OnDatabaseValueChanged()
                    DisplayValue()
                End If
            ElseIf TypeOf value Is FileAttachmentValue Then
                Dim newSerializedValue As Byte() = DirectCast(value, FileAttachmentValue).Serialize()
                If Not AttachmentValueBase.IsSerializedValueEqual(mySerializedValue, newSerializedValue) Then
                    myValue = value
                    mySerializedValue = newSerializedValue
                    OnContentChanged()
                    OnDatabaseValueChanged()
                    DisplayValue()
                End If
            Else
                If Not AttachmentValueBase.IsSerializedValueEqual(mySerializedValue, DirectCast(value, Byte())) Then
                    myValue = myField.CreateAttachmentValue()
                    myValue.Deserialize(value)
                    mySerializedValue = value
                    OnContentChanged()
                    OnDatabaseValueChanged()
                    DisplayValue()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Anything but a FileAttachmentField throws ArgumentException. A valid field resets the value
    ''' to an empty one and shows Clear only for nullable fields. Dropping is enabled unless the
    ''' field's parent is a FileAttachmentTable.
    ''' </summary>
    Public Property Field() As MiraRex.ApplicationCreator.Field Implements IDataControl.Field
        Get
            Return myField
        End Get
        Set(ByVal value As MiraRex.ApplicationCreator.Field)
            If TypeOf value Is FileAttachmentField Then
                Me.myField = DirectCast(value, FileAttachmentField)
                myValue = myField.CreateAttachmentValue()
                mySerializedValue = myValue.Serialize()
                CClear.Visible = myField.IsNullable
                EnableButtons()
                AllowDrop = (TypeOf value.Parent IsNot TableTypes.FileAttachmentTable)
            Else
                Throw New ArgumentException("Field must be a FileAttachmentField.", "Field")
            End If
        End Set
    End Property

    Public Property NoEdit() As Boolean Implements IDataControl.NoEdit
        Get
            Return myNoEdit
        End Get
        Set(ByVal value As Boolean)
            ' Buttons are refreshed and the event is raised only on an actual change.
            If value <> myNoEdit Then
                myNoEdit = value
                EnableButtons()
                OnNoEditChanged()
            End If
        End Set
    End Property

#End Region

End Class
