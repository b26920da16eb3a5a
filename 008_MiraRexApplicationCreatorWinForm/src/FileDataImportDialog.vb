' Collects a start folder, an include-subfolders flag and a file name pattern as entry fields,
' then turns them into the importer's file list when an import starts. FillFieldEntry creates the
' three fields and keeps references to them, and ImportStarting reads their values back through
' CFieldEntry. The default pattern passed to the constructor becomes both the pattern field's
' default and its current value.
Imports System.IO
Imports MiraRex.Utilities

''' <summary>
''' A standard customizable dialog for importing data from text files.
''' </summary>
Partial Public Class FileDataImportDialog

    Private myFolderNameField As MiraRex.ApplicationCreator.FieldTypes.StringField
    Private myFileNamePatternField As MiraRex.ApplicationCreator.FieldTypes.StringField
    Private myIncludeSubfoldersField As MiraRex.ApplicationCreator.FieldTypes.BooleanField
    Private myDefaultFileNamePattern As String = String.Empty

    Public Sub New()
        MyBase.New
        InitializeComponent()
    End Sub

    Public Sub New(ByVal importer As FileDataImporterBase, ByVal defaultFileNamePattern As String)
        MyBase.New(importer)
        ' These checks run only after MyBase.New has already received the importer, because VB
        ' requires the base constructor call to come first.
        If importer Is Nothing Then Throw New ArgumentNullException("importer")
        If defaultFileNamePattern Is Nothing Then Throw New ArgumentNullException("defaultFileNamePattern")
        Me.myDefaultFileNamePattern = defaultFileNamePattern
        InitializeComponent()
        ' The pattern is applied again here, after InitializeComponent, and is also written as the
        ' current entry value, not only as the default.
        If Me.myDefaultFileNamePattern.Length > 0 Then
            Me.myFileNamePatternField.DefaultValue = myDefaultFileNamePattern
            CFieldEntry.FieldValue(myFileNamePatternField) = myDefaultFileNamePattern
        End If
    End Sub

    Protected Overrides Sub FillFieldEntry()
        Dim Fields As FieldEntry.EntryFieldCollection = CFieldEntry.EntryFields

        myFolderNameField = New ApplicationCreator.FieldTypes.FileNameField("StartFolderName", False)
        myFolderNameField.FriendlyName = "Ordner"
        myFolderNameField.Hints.Add(New Hints.FileNameFieldModeHint(Global.MiraRex.WinForms.Controls.FileNameBox.FileMode.FindFolder))
        Fields.Add(myFolderNameField, True)

        myIncludeSubfoldersField = New ApplicationCreator.FieldTypes.BooleanField("IncludeSubfolders", True)
        myIncludeSubfoldersField.FriendlyName = "Mit Unterordnern"
        Fields.Add(myIncludeSubfoldersField, True)

        myFileNamePatternField = New ApplicationCreator.FieldTypes.StringField("FileNamePattern", False, 1, 255)
        myFileNamePatternField.FriendlyName = "Zu importierende Dateien"
        ' IsNullOrEmpty also covers the case where this method runs before the constructor has
        ' assigned myDefaultFileNamePattern.
        If Not String.IsNullOrEmpty(Me.myDefaultFileNamePattern) Then Me.myFileNamePatternField.DefaultValue = Me.myDefaultFileNamePattern
        Fields.Add(myFileNamePatternField, True)
    End Sub

    Public Shadows Property Importer() As FileDataImporterBase
        Get
            ' DirectCast throws if the base importer is set to a type other than
            ' FileDataImporterBase.
            Return DirectCast(MyBase.Importer, FileDataImporterBase)
        End Get
        Set(ByVal value As FileDataImporterBase)
            MyBase.Importer = value
        End Set
    End Property

    Private Sub FileDataImportDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.CFieldEntry.Focus()
    End Sub

    Private Sub FileDataImportDialog_ImportStarting(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ImportStarting
        Dim searchMode As SearchOption
        ' A checked box maps to AllDirectories and an unchecked one to TopDirectoryOnly.
        If DirectCast(CFieldEntry.FieldValue(myIncludeSubfoldersField), Boolean) Then searchMode = SearchOption.AllDirectories Else searchMode = SearchOption.TopDirectoryOnly
        ' The folder, the pattern and the search mode are read at import time, so any edits made
        ' before starting are used.
        Me.Importer.FileNames = New FileNameSearcher(DirectCast(CFieldEntry.FieldValue(myFolderNameField), String), DirectCast(Me.CFieldEntry.FieldValue(myFileNamePatternField), String), searchMode)
    End Sub

End Class
