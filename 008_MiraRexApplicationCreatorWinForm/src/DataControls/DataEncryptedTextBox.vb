' A composite password editor for EncryptedStringField values. Whenever either password box or the
' Windows password box changes, TakeValue derives the stored value: an error marker, DBNull, or
' the field's encryption of the first password. Setting DatabaseValue from outside decrypts it
' into both password boxes, while a flag stops TakeValue from reacting. Field must be set before
' values are encrypted. CheckWindowsPassword and SimilarityChecker enable the extra checks.
Imports MiraRex.ApplicationCreator.WinForms.DataControls
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.WinForms.Controls

Namespace DataControls
Partial Public Class DataEncryptedTextBox
    Implements IDataControl, IFullySelectableControl

	Public Sub New()
		InitializeComponent()
	End Sub

	Event ContentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements IDataControl.ContentChanged
	Protected Sub OnContentChanged()
		RaiseEvent ContentChanged(Me, EventArgs.Empty)
	End Sub
	Event DatabaseValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements IDataControl.DatabaseValueChanged
	Protected Sub OnDatabaseValueChanged()
		RaiseEvent DatabaseValueChanged(Me, EventArgs.Empty)
	End Sub
	Event NoEditChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements IDataControl.NoEditChanged
	Protected Sub OnNoEditChanged()
		RaiseEvent NoEditChanged(Me, EventArgs.Empty)
	End Sub

	' ######################################################################################################################
	' ##################################################  Eigenschaften  ###################################################
	' ######################################################################################################################


	Private myField As EncryptedStringField
	''' <summary>
	''' Kept as an empty string rather than Nothing. The getter maps empty to DBNull, and the setter
	''' maps DBNull and Nothing back to empty.
	''' </summary>
	Private myDatabaseValue As String = String.Empty
	''' <summary>
	''' True while the setter writes decrypted text into the password boxes, so any change events
	''' they raise do not feed back into TakeValue.
	''' </summary>
	Private myChangesAreLocal As Boolean

	Private myCheckWindowsPassword As Boolean

	Private mySimilarityChecker As IStringSimilarityChecker


	' ######################################################################################################################
	' ###################################################  Ereignisse  #####################################################
	' ######################################################################################################################


	Private Sub TakeValue()

		' Checks run in order and the first failure wins: a mismatch gives "#", a wrong Windows
		' password gives "W", and a password similar to the Windows one gives "S". For example,
		' "abc" and "abd" store "#" even if the Windows password is also wrong.
		If Not myChangesAreLocal Then
			If String.CompareOrdinal(CPassword1.Text, CPassword2.Text) <> 0 Then
				DatabaseValue = "#"
			ElseIf myCheckWindowsPassword AndAlso Not Utilities.DirectoryServices.Helpers.IsCurrentUserWindowsPasswordCorrect(CWindowsPassword.Text) Then
				DatabaseValue = "W"
			ElseIf myCheckWindowsPassword AndAlso mySimilarityChecker IsNot Nothing AndAlso mySimilarityChecker.AreSimilar(CPassword1.Text, CWindowsPassword.Text) Then
				DatabaseValue = "S"
			Else
				' An empty but matching password stores DBNull, so the getter returns DBNull
				' rather than an encrypted empty string.
				If CPassword1.Text.Length = 0 Then
					DatabaseValue = DBNull.Value
				Else
					DatabaseValue = myField.Encrypt(CPassword1.Text)
				End If
			End If
		End If

	End Sub

	''' <summary>
	''' All three input boxes route to the same recomputation, so the stored value reflects all of
	''' them after each change.
	''' </summary>
	Private Sub CPassword1_DatabaseValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CPassword1.DatabaseValueChanged

		TakeValue()

	End Sub

	Private Sub CPassword2_DatabaseValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CPassword2.DatabaseValueChanged

		TakeValue()

	End Sub

	Private Sub CWindowsPassword_DatabaseValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CWindowsPassword.DatabaseValueChanged

		TakeValue()

	End Sub

	' ######################################################################################################################
	' #########################################  Schnittstelle "MiraRex.ApplicationCreator.WinForms.DataControls.IDataControl"  ##########################################
	' ######################################################################################################################


	Property Field() As Field Implements IDataControl.Field
		Get

			Return myField

		End Get
		Set(ByVal Value As Field)

			If TypeOf Value Is EncryptedStringField Then
				myField = CType(Value, EncryptedStringField)
			Else
				Throw New ArgumentException("Field must be an EncryptedStringField.", "Field")
			End If

		End Set
	End Property

	Property NoEdit() As Boolean Implements IDataControl.NoEdit
		Get

			Return Not CPassword1.Enabled

		End Get
		Set(ByVal Value As Boolean)

			' Enabled equal to the new NoEdit value means the state is flipping; for example,
			' Enabled True with NoEdit True gives changed True. The event is raised only after all
			' three boxes are updated.
			Dim changed As Boolean = CPassword1.Enabled = Value
			CPassword1.Enabled = Not Value
            CPassword2.Enabled = Not Value
            CWindowsPassword.Enabled = Not Value
			If changed Then OnNoEditChanged()

		End Set
	End Property

	''' <summary>
	''' Only the two password boxes are limited; the Windows password box keeps its own length.
	''' </summary>
	Public Property MaxLength() As Integer
		Get
			Return CPassword1.MaxLength
		End Get
		Set(ByVal Value As Integer)
			CPassword1.MaxLength = Value
			CPassword2.MaxLength = Value
		End Set
	End Property

	Property DatabaseValue() As Object Implements IDataControl.DatabaseValue
		Get

			If myDatabaseValue.Length = 0 Then
				Return DBNull.Value
			Else
				Return myDatabaseValue
			End If

		End Get
		Set(ByVal Value As Object)

			Dim s As String

			If Value Is Nothing OrElse Convert.IsDBNull(Value) Then
				s = String.Empty
			Else
				s = DirectCast(Value, String)
			End If

			' Marker strings are never decrypted, so the boxes keep what the user typed while the
			' marker is stored. Without a field, nothing is decrypted either.
			If s <> "#" And s <> "W" And s <> "S" And myField IsNot Nothing Then
				myChangesAreLocal = True
				CPassword1.DatabaseValue = myField.Decrypt(s)
				CPassword2.DatabaseValue = CPassword1.DatabaseValue
				myChangesAreLocal = False
			End If

			' Comparing with the stored string means assigning the same value twice raises the
			' event only once.
			If s <> myDatabaseValue Then
				myDatabaseValue = s
				OnDatabaseValueChanged()
			End If

		End Set
    End Property

	' ######################################################################################################################
	' #######################################  Schnittstelle "MiraRex.WinForms.Controls.IFullySelectableControl"  #######################################
	' ######################################################################################################################

#Disable Warning CA1033 ' Interfacemethoden sind auf wiederholbare Vererbung hin zu ueberpruefen - "Sealed Class"
	Public Sub SelectFullContent() Implements IFullySelectableControl.SelectFullContent
#Enable Warning CA1033 ' Interfacemethoden sind auf wiederholbare Vererbung hin zu ueberpruefen
		CPassword1.SelectFullContent()
    End Sub

    ''' <summary>
    ''' Turning this off hides the Windows password box and its label, and it also skips both
    ''' Windows checks in TakeValue.
    ''' </summary>
    Public Property CheckWindowsPassword() As Boolean
        Get
            Return myCheckWindowsPassword
        End Get

        Set(ByVal Value As Boolean)
            myCheckWindowsPassword = Value
            CWindowsPassword.Visible = Value
            CWindowsPasswordLabel.Visible = Value
        End Set
    End Property

	Public Property SimilarityChecker As IStringSimilarityChecker
		Get
			Return mySimilarityChecker
		End Get
		Set(value As IStringSimilarityChecker)
			mySimilarityChecker = value
		End Set
	End Property
End Class
End Namespace
