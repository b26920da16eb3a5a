' Confirmation dialog for a password change. The caller presets NewPassword, and OK is accepted
' only when the user retypes that exact value. When CheckWindowsPassword is on, the user must also
' enter the current Windows password correctly. That check logs the current user on through the
' Win32 LogonUser API and closes the returned token on success.
Imports System.DirectoryServices

Public Class DataEncryptedTextBoxVerificationDialog

  Private myNewPassword As String = String.Empty
  Private myCheckWindowsPassword As Boolean

  Public Sub New()
    InitializeComponent()
  End Sub

  Private Declare Auto Function LogonUser Lib "advapi32.dll" (ByVal lpszUsername As String, ByVal lpszDomain As String, ByVal lpszPassword As String, ByVal dwLogonType As Integer, ByVal dwLogonProvider As Integer, ByRef phToken As IntPtr) As Boolean
  Private Declare Auto Function CloseHandle Lib "kernel32.dll" (ByVal handle As IntPtr) As Boolean

  <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
  <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1804:RemoveUnusedLocals", MessageId:="searcher")> _
  <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
  Private Function CheckCurrentUserWindowsPassword(ByVal password As String) As Boolean
    Dim currentUserName As String = ApplicationCreator.FieldTypes.SystemUserNameField.GetCurrentUserName()
    Dim separatorIndex As Integer = currentUserName.IndexOf("\"c)
    If separatorIndex > 0 Then
      Dim domainName As String = currentUserName.Substring(0, separatorIndex)
      Dim userName As String = currentUserName.Substring(separatorIndex + 1)
      Try
        Dim token As IntPtr = IntPtr.Zero
        If LogonUser(userName, domainName, password, 2, 0, token) Then
          CloseHandle(token)
          Return True
        End If
      Catch ex As Exception
      End Try
    End If
    Return False
  End Function

  Private Sub COK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles COK.Click

    ' The comparison is ordinal, so any difference in case or culture counts as a mismatch, and
    ' the warning asks for the new password to be typed exactly the same.
    If String.CompareOrdinal(CNewPassword.Text, myNewPassword) <> 0 Then
      MessageBox.Show(Me, "Sie müssen das neue Kennwort exakt identisch eingeben.", "Kennwort ändern", MessageBoxButtons.OK, MessageBoxIcon.Warning)
      CNewPassword.Focus()
    Else
      If myCheckWindowsPassword AndAlso Not CheckCurrentUserWindowsPassword(COldPassword.Text) Then
        MessageBox.Show(Me, "Sie müssen das bisherige Kennwort richtig eingeben.", "Kennwort ändern", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        COldPassword.Focus()
      Else
        ' Setting DialogResult closes a modally shown form; after either warning the dialog stays
        ' open and focus moves to the field to correct.
        DialogResult = DialogResult.OK
      End If
    End If

  End Sub

  Public Property NewPassword() As String
    Get
      Return myNewPassword
    End Get
    Set(ByVal Value As String)
      ' Nothing is stored as an empty string, so the comparison in COK_Click always works against
      ' a real string.
      If Value Is Nothing Then
        myNewPassword = String.Empty
      Else
        myNewPassword = Value
      End If
    End Set
  End Property

  Public Property CheckWindowsPassword() As Boolean
    Get
      Return myCheckWindowsPassword
    End Get
    Set(ByVal Value As Boolean)
      myCheckWindowsPassword = Value
      COldPasswordLabel.Visible = Value
      COldPassword.Visible = Value
    End Set
  End Property

End Class
