' STAND-IN for the host program Word (not rebuilt). GetObject(, "Word.Application") looks for
' WordApplication by its ProgId. Only the members that 009 MicrosoftWordTextTyper calls; the
' typed text is kept in Selection.Text, where a test can read it.

Imports System.Runtime.InteropServices

<ProgId("Word.Application")> _
Public Class WordApplication
    Public ReadOnly Property Selection As New WordSelection
    Public Property IsActive As Boolean

    Public Sub Activate()
        IsActive = True
    End Sub
End Class

Public Class WordSelection
    Private myText As New System.Text.StringBuilder

    Public Sub TypeText(ByVal text As String)
        myText.Append(text)
    End Sub

    Public ReadOnly Property Text As String
        Get
            Return myText.ToString()
        End Get
    End Property
End Class
