Option Strict On
Option Explicit On
Option Infer Off

Imports System.Diagnostics
Imports System.Web

Namespace TableActionTypes
	''' <summary>
	''' Action that opens the record's address on an online map in the default browser.
	''' </summary>
	Public MustInherit Class ShowMapBase
		Inherits TableActionBase

		Public Const DefaultFriendlyName As String = "Landkarte anzeigen"


		Protected MustOverride Function GetCommaSeparatedAddressText(ByVal args As TableActionArgs) As String

		Private Shared Function GetOptions(ByVal saveBeforeInvocation As Boolean) As TableActionOptions
			' AllowedOnNoRow is left out, so MayOffer rejects the action when there is no invoking
			' row.
			Dim result As TableActionOptions = TableActionOptions.AllowedOnUnchangedRow Or _
				TableActionOptions.AllowedOnAddedRow Or TableActionOptions.AllowedOnModifiedRow Or _
				TableActionOptions.AllowedOnMasterForm Or TableActionOptions.AllowedOnDetailForm Or _
				TableActionOptions.WillOpenForm Or TableActionOptions.AllowedWithoutForm
			If saveBeforeInvocation Then result = result Or TableActionOptions.SaveBeforeInvocation

			Return result
		End Function

		''' <summary>
		''' Initializes a new instance of <see cref="ShowMapBase"></see>
		''' </summary>
		''' <param name="name">Name for the action.</param>
		''' <param name="saveBeforeInvocation">Determines whether an attempt will be made to save
		''' the table's unsaved changes by invoking the <see cref="TableActionArgs.MasterForm"></see>
		''' 's <see cref="MasterForm.Save"></see> method prior to invoking this <see cref="TableActionBase"></see>
		''' .</param>
		Protected Sub New(ByVal name As String, ByVal saveBeforeInvocation As Boolean)
			MyBase.New(name, GetOptions(saveBeforeInvocation))
			Me.FriendlyName = DefaultFriendlyName
		End Sub

		<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Security", "CA2122:DoNotIndirectlyExposeMethodsWithLinkDemands")> _
		Public Shared Sub DisplayMapInBrowser(ByVal commaSeparatedAddressText As String)
			' Throws on an empty address, whereas Action just skips it.
			If String.IsNullOrEmpty(commaSeparatedAddressText) Then Throw New ArgumentNullException("commaSeparatedAddressText")

			' The address is URL-encoded, so commas and spaces survive in the query, e.g. "A St 1,
			' Town" becomes "A+St+1%2c+Town".
			Process.Start("https://www.bing.com/maps?where1=" & HttpUtility.UrlEncode(commaSeparatedAddressText))
		End Sub

		Public Overrides Sub Action(ByVal args As TableActionArgs)
			Dim addressText As String = Me.GetCommaSeparatedAddressText(args)
			' A null or empty address does nothing, so no browser opens and no exception is
			' raised.
			If Not String.IsNullOrEmpty(addressText) Then
				ShowMapBase.DisplayMapInBrowser(addressText)
			End If
		End Sub
	End Class
End Namespace
