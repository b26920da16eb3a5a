Option Explicit On
Option Infer On

Imports MiraRex.Utilities

Partial Public Class ApplicationDescription

#Region "User Manual Creation"
  Partial Private Class UserManualCreator
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Supplies the name and website, while the documenter receives each heading, paragraph and
    ''' list call in order.
    ''' </summary>
    Private myDescription As ApplicationDescription
    Private myDoc As ManualHtmlDocumenter

    Private Sub WriteIntro()
      myDoc.Heading(myDescription.Name)

      myDoc.ParagraphBegin()
      myDoc.Text(String.Format("© {0} ", Date.Today.Year))
      myDoc.Link(New Uri("https://www.musterfirma.example/"), "Musterfirma AG")
      myDoc.Text(".")
      myDoc.ParagraphEnd()

      myDoc.ParagraphBegin()
      ' The {1:d} specifier renders today's date in the current culture's short date format.
      myDoc.Text(String.Format("Diese Dokumentation ist als Nachschlagewerk über die Bildschirmmasken, Berichte und Befehle von {0} gedacht (Stand {1:d}).", myDescription.Name, Date.Today))
      ' Without a website the paragraph closes right after the dated sentence.
      If myDescription.InformationalWebsite IsNot Nothing Then
        myDoc.Text(String.Format(" Weitere Informationen zu {0} finden Sie unter ", myDescription.Name))
        myDoc.Link(myDescription.InformationalWebsite)
        myDoc.Text(".")
      End If
      myDoc.ParagraphEnd()

    End Sub

    ''' <summary>
    ''' Lists the master forms selected by isImportant as bookmark links. The target for a form
    ''' named "Customer" is "Form_Customer".
    ''' </summary>
    Private Sub WriteMasterFormsTableOfContents(ByVal isImportant As Boolean)
      myDoc.ListBegin()
      ' If no forms match, the list is still opened and closed, leaving it empty.
      For Each MasterForm As MasterForm In GetMasterForms(isImportant)
        ' The link text shows FriendlyName, while the target is built from Name.
        myDoc.BookmarkLinkListEntry("Form_" & MasterForm.Name, MasterForm.FriendlyName)
      Next
      myDoc.ListEnd()
    End Sub

  End Class
#End Region


End Class
