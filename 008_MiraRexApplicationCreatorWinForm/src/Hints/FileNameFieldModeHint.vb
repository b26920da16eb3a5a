' Hint for a FileNameField that configures its file-name box: the FileMode, checks for existing
' files and paths, an overwrite prompt, a start folder, a browse dialog title, and whether
' searching and browsing are offered. All checks and both enable flags default to True and the
' strings to empty. The string setters turn Nothing into an empty string, so the getters never
' return Nothing. Only the mode-only constructor adapts the other settings to the mode.
Option Explicit On 
Option Strict On

Imports MiraRex.ApplicationCreator.FieldTypes

Namespace Hints
Public Class FileNameFieldModeHint
	Inherits HintBase

#Region "Construction"
	Public Sub New()
	End Sub

	Public Sub New(ByVal mode As MiraRex.WinForms.Controls.FileNameBox.FileMode)
		myMode = mode
		' For Save, a file that does not exist yet must be accepted, so the existence check is
		' turned off and the overwrite prompt is on.
		If mode = MiraRex.WinForms.Controls.FileNameBox.FileMode.Save Then
			myCheckFileExists = False
			myOverwritePrompt = True
		End If
	End Sub

	Public Sub New(ByVal browseDialogTitle As String)
		SetBrowseDialogTitleInternal(browseDialogTitle)
	End Sub

	Public Sub New(ByVal mode As MiraRex.WinForms.Controls.FileNameBox.FileMode, ByVal browseDialogTitle As String)
		' Sets the mode alone, so CheckFileExists stays True here even for Save unless it is set
		' afterwards.
		myMode = mode
		SetBrowseDialogTitleInternal(browseDialogTitle)
	End Sub
#End Region

	Public Overrides Function IsApplicableToType(ByVal targetParent As IHintable) As Boolean
		Return TypeOf targetParent Is FileNameField
	End Function

	Private myMode As MiraRex.WinForms.Controls.FileNameBox.FileMode
	Public Property Mode() As MiraRex.WinForms.Controls.FileNameBox.FileMode
		Get
			Return myMode
		End Get
		Set(ByVal Value As MiraRex.WinForms.Controls.FileNameBox.FileMode)
			myMode = Value
		End Set
	End Property

	Private myCheckFileExists As Boolean = True
	Public Property CheckFileExists() As Boolean
		Get
			Return myCheckFileExists
		End Get
		Set(ByVal Value As Boolean)
			myCheckFileExists = Value
		End Set
	End Property

	Private myCheckPathExists As Boolean = True
	Public Property CheckPathExists() As Boolean
		Get
			Return myCheckPathExists
		End Get
		Set(ByVal Value As Boolean)
			myCheckPathExists = Value
		End Set
	End Property

	Private myOverwritePrompt As Boolean = True
	Public Property OverwritePrompt() As Boolean
		Get
			Return myOverwritePrompt
		End Get
		Set(ByVal Value As Boolean)
			myOverwritePrompt = Value
		End Set
	End Property

	Private myInitialDirectory As String = String.Empty
	Public Property InitialDirectory() As String
		Get
			Return myInitialDirectory
		End Get
		Set(ByVal Value As String)
			If Value Is Nothing Then
				Value = String.Empty
			End If
			myInitialDirectory = Value
		End Set
	End Property

	''' <summary>
	''' Shared by the title constructors and the BrowseDialogTitle setter so that both map Nothing
	''' to an empty string.
	''' </summary>
	Private Sub SetBrowseDialogTitleInternal(ByVal value As String)
		If value Is Nothing Then
			myBrowseDialogTitle = String.Empty
		Else
			myBrowseDialogTitle = value
		End If
	End Sub

	Private myBrowseDialogTitle As String = String.Empty
	Public Property BrowseDialogTitle() As String
		Get
			Return myBrowseDialogTitle
		End Get
		Set(ByVal Value As String)
			SetBrowseDialogTitleInternal(Value)
		End Set
	End Property

	Private mySearchEnabled As Boolean = True
	Public Property SearchEnabled() As Boolean
		Get
			Return mySearchEnabled
		End Get
		Set(ByVal Value As Boolean)
			mySearchEnabled = Value
		End Set
	End Property

	Private myBrowseEnabled As Boolean = True
	Public Property BrowseEnabled() As Boolean
		Get
			Return myBrowseEnabled
		End Get
		Set(ByVal Value As Boolean)
			myBrowseEnabled = Value
		End Set
	End Property

	Public Shared Shadows Function Find(ByVal hints As HintBaseCollection) As FileNameFieldModeHint
		' Shadows the base Find to return this hint type from a hint collection.
		Return CType(HintBase.Find(hints, GetType(FileNameFieldModeHint)), FileNameFieldModeHint)
	End Function

End Class
End Namespace
