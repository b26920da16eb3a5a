' STAND-IN for the host program Outlook (not rebuilt). GetObject(, "Outlook.Application") looks for
' OutlookApplication by its ProgId. Only the members that 008 MicrosoftOutlookDocumentFiller calls;
' a mail made from a template starts empty (the stand-in reads no .msg file) and is kept, with what
' was filled in, in Items, where a test can read it.

Imports System.Runtime.InteropServices

<ProgId("Outlook.Application")> _
Public Class OutlookApplication
    Public ReadOnly Property Items As New List(Of OutlookMailItem)

    Public Function CreateItemFromTemplate(ByVal templatePath As String) As OutlookMailItem
        Dim item As New OutlookMailItem(templatePath)
        Items.Add(item)
        Return item
    End Function
End Class

Public Class OutlookMailItem
    Public Sub New(ByVal templatePath As String)
        Me.TemplatePath = templatePath
    End Sub

    Public ReadOnly Property TemplatePath As String
    Public Property [To] As String = String.Empty
    Public Property CC As String = String.Empty
    Public Property BCC As String = String.Empty
    Public Property Subject As String = String.Empty
    ''' <summary>1 plain text, 2 HTML.</summary>
    Public Property BodyFormat As Integer = 1
    Public Property Body As String = String.Empty
    Public Property HTMLBody As String = String.Empty
    Public Property IsDisplayed As Boolean

    Public Sub Display(ByVal modal As Object)
        IsDisplayed = True
    End Sub
End Class
