' Shows a bitmap attachment field read-only, with buttons to save, preview, launch and copy its
' image. The Field setter must run first, because it supplies the empty value that the other
' members rely on. DatabaseValue is the bridge to storage: it accepts a value object or serialized
' bytes, detects changes by comparing serialized forms, raises events and then refreshes the
' display. The optional preview window is tied to the hosting form's lifetime through a FormClosed
' handler, so that handler is added and removed together with the window.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports System.IO
Imports System.Diagnostics
Imports System.Drawing.Imaging
Imports System.Text
Imports System.Windows.Forms

Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.Utilities

Public Class ReadOnlyBitmapAttachmentControl
  Inherits UserControl
  Implements IDataControl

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

  ''' <summary>
  ''' Stays Nothing until the first preview click, and returns to Nothing whenever the window
  ''' closes, whether by the user, the parent form or the control.
  ''' </summary>
  Private WithEvents myPreviewWindow As BitmapAttachmentPreviewWindow

  Private myField As BitmapAttachmentField
  Private myValue As BitmapAttachmentValue
  ''' <summary>
  ''' Cached serialization of myValue, which DatabaseValue compares against new input so that events
  ''' fire only on a real change.
  ''' </summary>
  Private mySerializedValue() As Byte
  Private myNoEdit As Boolean
  ''' <summary>
  ''' Maps lowercase extensions to encoders; jpg/jpeg and tif/tiff share a format, so either
  ''' spelling saves the same way.
  ''' </summary>
  Private myImageFormats As New Dictionary(Of String, ImageFormat)

  ''' <summary>
  ''' Remembers the form the FormClosed handler was attached to, so the handler can be removed even
  ''' if ParentForm changes before the preview closes.
  ''' </summary>
  Private myParentForm As Form

  Public Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

  End Sub

  ''' <summary>
  ''' The persistence key is qualified by the parent's name when there is one, e.g. "Table.Photo"
  ''' rather than "Photo", so same-named fields in different parents keep separate settings.
  ''' </summary>
  Private Sub EnsurePreviewIsOpened()

    If myPreviewWindow Is Nothing Then
      myPreviewWindow = New BitmapAttachmentPreviewWindow()
      If myField.Parent Is Nothing Then
        myPreviewWindow.PersistenceKey = myField.Name
        myPreviewWindow.Text = myField.FriendlyName
      Else
        myPreviewWindow.PersistenceKey = myField.Parent.Name & "." & myField.Name
        myPreviewWindow.Text = myField.Parent.FriendlyName & " - " & myField.FriendlyName
      End If

      myParentForm = ParentForm
      If myParentForm IsNot Nothing Then
        AddHandler myParentForm.FormClosed, AddressOf ParentFormClosedHandler
      End If

      myPreviewWindow.Show(ParentForm)
    End If

  End Sub

  ''' <summary>
  ''' Pass True only from the preview's own FormClosed, where the window is already closing and
  ''' calling Close again is not wanted.
  ''' </summary>
  Private Sub EnsurePreviewIsClosed(ByVal closing As Boolean)

    If myPreviewWindow IsNot Nothing Then
      If Not closing Then
        myPreviewWindow.Close()
      End If
      myPreviewWindow = Nothing

      If myParentForm IsNot Nothing Then
        RemoveHandler myParentForm.FormClosed, AddressOf ParentFormClosedHandler
        myParentForm = Nothing
      End If
    End If

  End Sub

  ''' <summary>
  ''' AndAlso guards the null field case, because myValue exists only once Field has been set.
  ''' </summary>
  Private Sub EnableButtons()

    CSave.Enabled = (myField IsNot Nothing) AndAlso Not myValue.IsNull
    CPreview.Enabled = CSave.Enabled
    CLaunch.Enabled = CSave.Enabled
    CCopy.Enabled = CSave.Enabled
  End Sub

  <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
  Private Sub Launch()
    Try
      myValue.Launch()
    Catch ex As Exception
      MessageBox.Show(Me, ex.Message, "Anlage aufrufen", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

  ''' <summary>
  ''' Reassigning the same object after checkout makes DatabaseValue reserialize it, so events fire
  ''' only if CheckoutAndEdit changed the serialized form.
  ''' </summary>
  <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
  Private Sub Edit()
    Try
      myValue.CheckoutAndEdit()
      DatabaseValue = myValue
    Catch ex As Exception
      MessageBox.Show(Me, ex.Message, "Anlage aufrufen", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

  ''' <summary>
  ''' A null value is swapped for a fresh empty one from the field, and its serialization is
  ''' recached, so later comparisons start from the field's own empty state. An open preview is
  ''' closed in that case and updated otherwise.
  ''' </summary>
  Private Sub DisplayValue()

    CPictureBox.Image = myValue.Content

    If myValue.IsNull Then
      myValue = DirectCast(myField.CreateAttachmentValue(), BitmapAttachmentValue)
      mySerializedValue = myValue.Serialize()
      EnsurePreviewIsClosed(False)
      CToolTip.SetToolTip(CPictureBox, String.Empty)
      CContentDate.Text = String.Empty
    Else
      If myPreviewWindow IsNot Nothing Then
        myPreviewWindow.Image = myValue.Content
      End If
      CToolTip.SetToolTip(CPictureBox, "Ursprünglicher Dateiname: " & myValue.SourceFileName)
      CContentDate.Text = myValue.ContentDate.ToString()
      If myValue.CheckoutFileName.Length = 0 Then
        CToolTip.SetToolTip(CContentDate, String.Empty)
      Else
        CContentDate.Text &= " (in Bearbeitung)"
        CToolTip.SetToolTip(CContentDate, "In Bearbeitung als " & myValue.CheckoutFileName)
      End If
    End If

    CContentType.Text = myValue.ExtensionWithoutDot

    CContentDate.Visible = (Not myValue.IsNull)
    CContentType.Visible = (Not myValue.IsNull)
  End Sub

  <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
  Private Sub OpenExplorer()

    Try
      Dim myDocumentsFolder As String = Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
      Process.Start(myDocumentsFolder)
    Catch ex As Exception
      Logging.Log(ex)
    End Try

  End Sub

  ''' <summary>
  ''' Returns True only on the call that fills the table, which is the first one; callers use this
  ''' to do one-time setup.
  ''' </summary>
  Private Function RegisterImageFormats() As Boolean

    If myImageFormats.Count = 0 Then
      myImageFormats.Add("bmp", ImageFormat.Bmp)
      myImageFormats.Add("gif", ImageFormat.Gif)
      myImageFormats.Add("jpg", ImageFormat.Jpeg)
      myImageFormats.Add("jpeg", ImageFormat.Jpeg)
      myImageFormats.Add("png", ImageFormat.Png)
      myImageFormats.Add("tif", ImageFormat.Tiff)
      myImageFormats.Add("tiff", ImageFormat.Tiff)
      Return True
    Else
      Return False
    End If

  End Function

  Private Sub ParentFormClosedHandler(ByVal sender As Object, ByVal e As FormClosedEventArgs)
    EnsurePreviewIsClosed(False)
  End Sub

  Private Sub BitmapAttachmentControl_ParentChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ParentChanged
    EnsurePreviewIsClosed(False)
  End Sub

  Private Sub BitmapAttachmentControl_EnabledChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.EnabledChanged
    EnableButtons()
  End Sub

  <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
  Private Sub CSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CSave.Click

    ' The filter is built only on the first click, and later clicks reuse the Filter and
    ' FilterIndex already set on the dialog. Example: save extensions {png, xyz, jpg} with the
    ' value in jpg give "PNG-Dateien|*.png|JPG-Dateien|*.jpg" and FilterIndex 2, because xyz is
    ' skipped and does not advance the 1-based index.
    If RegisterImageFormats() Then
      Dim myFilter As New StringBuilder()
      Dim myFilterIndex As Integer = 1
      Dim mySelectedFilterIndex As Integer = -1

      For Each myExtension As String In myField.GetAcceptableExtensionsWithoutDot(ActionableFileExtension.ValidActionTypes.Save)
        If myImageFormats.ContainsKey(myExtension) Then

          If myFilter.Length > 0 Then
            myFilter.Append("|"c)
          End If
          myFilter.Append(myExtension.ToUpper())
          myFilter.Append("-Dateien|*.")
          myFilter.Append(myExtension)
          If myExtension = myValue.ExtensionWithoutDot And mySelectedFilterIndex < 0 Then
            mySelectedFilterIndex = myFilterIndex
          End If
          myFilterIndex += 1
        End If
      Next
      CSaveFileDialog.Filter = myFilter.ToString()
      If mySelectedFilterIndex > 0 Then
        CSaveFileDialog.FilterIndex = mySelectedFilterIndex
      End If
    End If
    If myValue IsNot Nothing AndAlso Not myValue.IsNull Then
      CSaveFileDialog.FileName = System.IO.Path.GetFileName(myValue.SourceFileName)
    End If

    If CSaveFileDialog.ShowDialog(Me) = DialogResult.OK Then

      ' Substring(1) drops the leading dot and ToLower matches the lowercase keys, so "Bild.PNG"
      ' selects the png encoder whatever filter is chosen.
      Dim mySelectedExtension As String = System.IO.Path.GetExtension(CSaveFileDialog.FileName).Substring(1).ToLower()
      If myImageFormats.ContainsKey(mySelectedExtension) Then
        Try
          ParentForm.UseWaitCursor = True
          ' The encoder comes from the typed extension, not the filter index, so the file's format
          ' always matches its name.
          myValue.Content.Save(CSaveFileDialog.FileName, myImageFormats(mySelectedExtension))
        Catch ex As Exception
          ParentForm.UseWaitCursor = False
          MessageBox.Show(Me, "Die Datei konnte nicht gespeichert werden: " & ex.Message, "Anlage speichern", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
          ParentForm.UseWaitCursor = False
        End Try
      Else
        MessageBox.Show(Me, "Sie müssen eine der angebotenen Dateinamenserweiterungen verwenden.", "Anlage speichern", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      End If
    End If

  End Sub

  Private Sub CLaunch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CLaunch.Click
    Launch()
  End Sub

  Private Sub CPreview_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CPreview.Click
    EnsurePreviewIsOpened()
    myPreviewWindow.Image = myValue.Content
  End Sub

  Private Sub CCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CCopy.Click
    myValue.CopyToClipboard()
  End Sub

  Private Sub myPreviewWindow_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles myPreviewWindow.FormClosed
    EnsurePreviewIsClosed(True)
  End Sub

  Private Sub CPictureBox_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles CPictureBox.DoubleClick
    Launch()
  End Sub

  ''' <summary>
  ''' Storage sees DBNull for an empty attachment and the cached byte array otherwise, never the
  ''' value object itself.
  ''' </summary>
  Property DatabaseValue() As Object Implements IDataControl.DatabaseValue
    Get
      If myValue Is Nothing OrElse myValue.IsNull Then
        Return DBNull.Value
      Else
        Return mySerializedValue
      End If
    End Get
    Set(ByVal value As Object)
      ' Clearing an already-null value does nothing, so no events fire.
      If value Is Nothing OrElse Convert.IsDBNull(value) Then
        If Not myValue.IsNull Then
          myValue = DirectCast(myField.CreateAttachmentValue(), BitmapAttachmentValue)
          mySerializedValue = myValue.Serialize()
          OnContentChanged()
          OnDatabaseValueChanged()
          DisplayValue()
        End If
      ElseIf TypeOf value Is BitmapAttachmentValue Then
        Dim myNewSerializedValue() As Byte = DirectCast(value, BitmapAttachmentValue).Serialize()
        If Not BitmapAttachmentValue.IsSerializedValueEqual(mySerializedValue, myNewSerializedValue) Then
          myValue = DirectCast(value, BitmapAttachmentValue)
          mySerializedValue = myNewSerializedValue
          OnContentChanged()
          OnDatabaseValueChanged()
          DisplayValue()
        End If
      Else
        If Not BitmapAttachmentValue.IsSerializedValueEqual(mySerializedValue, DirectCast(value, Byte())) Then
          myValue = DirectCast(myField.CreateAttachmentValue(), BitmapAttachmentValue)
          myValue.Deserialize(DirectCast(value, Byte()))
          mySerializedValue = DirectCast(value, Byte())
          ' Events are raised before DisplayValue, so handlers see the new value while the display
          ' still shows the old one.
          OnContentChanged()
          OnDatabaseValueChanged()
          DisplayValue()
        End If
      End If
    End Set
  End Property

  Property Field() As Field Implements IDataControl.Field
    Get
      Return myField
    End Get
    Set(ByVal value As Field)
      ' Resets to the field's empty value, so any earlier content is discarded. Dropping is
      ' disabled when the field belongs to a BitmapAttachmentTable.
      If TypeOf value Is BitmapAttachmentField Then
        myField = DirectCast(value, BitmapAttachmentField)
        myValue = DirectCast(myField.CreateAttachmentValue(), BitmapAttachmentValue)
        mySerializedValue = myValue.Serialize()
        EnableButtons()
        AllowDrop = Not (TypeOf value.Parent Is MiraRex.ApplicationCreator.TableTypes.BitmapAttachmentTable)
      Else
        Throw New ArgumentException("Field must be a BitmapAttachmentField.", "Field")
      End If
    End Set
  End Property

  Property NoEdit() As Boolean Implements IDataControl.NoEdit
    Get
      Return myNoEdit
    End Get
    Set(ByVal value As Boolean)
      ' Events and button refresh happen only when the flag actually flips, so repeated
      ' assignments are silent.
      If value <> myNoEdit Then
        myNoEdit = value
        EnableButtons()
        OnNoEditChanged()
      End If
    End Set
  End Property

End Class
