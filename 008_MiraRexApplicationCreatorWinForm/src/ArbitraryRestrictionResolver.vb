' Connects an ArbitraryRestriction to the user interface. When its value changes, the main form
' title is reset and all open data documents are closed. When it demands a value, a find dialog
' asks the user for a primary key in the restricted table.
Imports MiraRex.ApplicationCreator

Public Class ArbitraryRestrictionResolver

    Private WithEvents myRestriction As ArbitraryRestriction

    Private Sub myRestriction_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles myRestriction.ValueChanged
        ' Skipped when no default completer exists, so a value change is harmless before the main
        ' form is set up.
        If ApplicationCompleter.DefaultApplicationCompleter IsNot Nothing Then
            ' Alle geöffneten Formulare in den Ursprungszustand zurückversetzen:
            ApplicationCompleter.DefaultApplicationCompleter.MainForm.ResetMainFormTitleText()
            ApplicationCompleter.DefaultApplicationCompleter.MainForm.CloseAllDataDocuments()
        End If
    End Sub

    Private Sub myRestriction_DemandValue(ByVal sender As Object, ByVal e As ArbitraryRestriction.DemandValueEventArgs) Handles myRestriction.DemandValue
        Dim u As FindResult = FindDialog.FindPrimaryKey(ApplicationCompleter.DefaultApplicationCompleter, myRestriction.Table, False, myRestriction.FriendlyName)
        ' e.Value is set only when a key was found; if the search is cancelled or finds nothing,
        ' e.Value keeps whatever it held.
        If u.ResultType = FindResult.FindResultType.KeyFound Then
            e.Value = u.FoundPrimaryKey
        End If
        u = Nothing
    End Sub

    Public Sub New(ByVal restriction As ArbitraryRestriction)
        If restriction Is Nothing Then Throw New ArgumentNullException("restriction")
        myRestriction = restriction
    End Sub

    Public ReadOnly Property Restriction() As ArbitraryRestriction
        Get
            Return myRestriction
        End Get
    End Property

End Class
