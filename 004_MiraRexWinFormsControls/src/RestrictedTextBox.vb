' Limits typing in a text box to the characters in ValidCharacters. Any other printable key causes
' a beep and is swallowed, while control keys pass through. If FillCharacter is set to anything
' but NonFillCharacter, validation pads Text with that character up to MaxLength.
Imports System.ComponentModel

Public Class RestrictedTextBox
    Inherits System.Windows.Forms.TextBox

    ''' <summary>
    ''' Means no padding; it is FillCharacter's default.
    ''' </summary>
    Public Const NonFillCharacter As Char = Microsoft.VisualBasic.ChrW(0)

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Property ValidCharacters() As String
        Get
            Return myValidCharacters
        End Get
        Set(ByVal Value As String)
            ' An empty value is refused too, so KeyPress always has at least one allowed character
            ' to check against.
            If Value Is Nothing OrElse Value.Length = 0 Then
                Throw New ArgumentNullException("ValidCharacters")
            End If
            myValidCharacters = Value
        End Set
    End Property
    Private myValidCharacters As String = "0123456789"

    Public Property FillCharacter() As Char
        Get
            Return myFillCharacter
        End Get
        Set(ByVal Value As Char)
            myFillCharacter = Value
        End Set
    End Property
    Private myFillCharacter As Char = Me.NonFillCharacter

	Private Sub RestrictedTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
		' Keys outside these classes, such as backspace, exit here and are never blocked.
		If _
		 Not (([Char].IsLetterOrDigit(e.KeyChar)) Or ([Char].IsPunctuation(e.KeyChar)) Or ([Char].IsPunctuation(e.KeyChar)) Or ([Char].IsSeparator(e.KeyChar)) Or ([Char].IsSurrogate(e.KeyChar)) Or ([Char].IsSymbol(e.KeyChar))) Then _
		  Exit Sub
		If myValidCharacters.IndexOf(e.KeyChar) < 0 Then
			Microsoft.VisualBasic.Beep()
			e.Handled = True
		End If
	End Sub

    Private Sub FillText()
        If _
         Not (myFillCharacter = Me.NonFillCharacter) And _
         Me.Text.Length < Me.MaxLength Then
            ' With MaxLength 5, Text "12" and fill '0', this appends three zeros, giving "12000".
            Me.Text &= New String(myFillCharacter, Me.MaxLength - Me.Text.Length)
        End If
    End Sub

    Private Sub RestrictedTextBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Validating
        Me.FillText()
    End Sub

End Class
