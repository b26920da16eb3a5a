' Fills a saved Outlook message file by creating a new mail item from it through late-bound COM
' automation. Placeholders are then replaced in its recipients, subject and body. FillDocument
' attaches to a running Outlook or starts one, and retries the item creation while Outlook rejects
' calls. It then edits the fields, displays the mail and finally releases the item and application
' references.
Imports MiraRex.Utilities

Namespace DocumentFilling

	Public Class MicrosoftOutlookDocumentFiller
		Implements IDocumentFiller

		Public ReadOnly Property ProviderName() As String Implements IDocumentFiller.ProviderName
			Get
				Return "Microsoft Outlook-Mail-Datei"
			End Get
		End Property

		''' <summary>
		''' Only the msg extension is accepted, case-insensitively; an empty extension throws.
		''' </summary>
		Public Function CanHandle(extensionWithoutDot As String) As Boolean Implements IDocumentFiller.CanHandle
			If String.IsNullOrEmpty(extensionWithoutDot) Then Throw New ArgumentNullException("extensionWithoutDot")
			Return String.Compare(extensionWithoutDot, "msg", True) = 0
		End Function

		<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")>
		Public Function FillDocument(args As FillDocumentArgs) As Boolean Implements IDocumentFiller.FillDocument
			If args Is Nothing Then Throw New ArgumentNullException("args")

			Dim application As Object
			Try
				' GetObject throws when Outlook is not running, which falls back to starting it.
				application = GetObject(, "Outlook.Application")
			Catch e As Exception
				application = CreateObject("Outlook.Application")
			End Try
			If application IsNot Nothing Then
				Try
					'NOTE: fehlerhafte COMExceptions, wenn schon ein reply anfragt wird:
					' - Retry last COM call or make another call in a few seconds
					' - The server threw an exception (exception from HRESULT: 0x80010001 (RPC_E_CALL_REJECTED
					Dim message As Object = Nothing
					Dim tryCount As Integer
					Do
						Try
							' A new item is created from the file as template, so the edits below
							' do not touch the msg file itself.
							message = application.CreateItemFromTemplate(args.FullPath)
						Catch exc As System.Runtime.InteropServices.COMException When exc.ErrorCode = -2147417846 'RPC_E_CALL_REJECTED
							' Rejected calls are retried once a second: the first nine rejections
							' each sleep, and the tenth rethrows, so there are at most ten
							' attempts. Other exceptions propagate at once.
							tryCount += 1
							If tryCount < 10 Then
								System.Threading.Thread.Sleep(1000)
							Else
								Throw
							End If
						End Try
					Loop Until message IsNot Nothing OrElse tryCount > 10
					If message IsNot Nothing Then
						Try
							' Recipient lines and subject use the same replacement flags as a
							' plain-text body.
							message.To = args.ReplacePlaceholders(DirectCast(message.To, String), True, False, True)
							message.CC = args.ReplacePlaceholders(DirectCast(message.CC, String), True, False, True)
							message.BCC = args.ReplacePlaceholders(DirectCast(message.BCC, String), True, False, True)
							message.Subject = args.ReplacePlaceholders(DirectCast(message.Subject, String), True, False, True)
							Select Case CType(message.BodyFormat, Integer)
								Case 1 'olFormatPlain (analog Microsoft.Office.Interop.Outlook.OlBodyFormat.olFormatPlain)
									message.Body = args.ReplacePlaceholders(DirectCast(message.Body, String), True, False, True)
								Case 2 'olFormatHTML
									' HTML bodies are replaced with different ReplacePlaceholders
									' flags than plain text.
									message.HTMLBody = args.ReplacePlaceholders(DirectCast(message.HTMLBody, String), False, True, True)
								Case Else
									' Any other body format leaves the body unchanged and adds a
									' remark for the user instead.
									args.RemarksFromFiller.Add("Platzhalter im Textkörper werden nur für Nur-Text- und HTML-Mails unterstützt.")
							End Select

							' Display(False) shows the mail non-modally, so the call returns while
							' the window stays open.
							message.Display(False)

							args.DocumentWasOpenedInTargetApplication = True

						Finally
							' The item reference is released even if a replacement or Display
							' throws.
							If System.Runtime.InteropServices.Marshal.IsComObject(message) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(message)
						End Try
					End If
				Finally
					If System.Runtime.InteropServices.Marshal.IsComObject(application) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(application)
				End Try
			End If

			' Returns True even when no application was obtained; only
			' DocumentWasOpenedInTargetApplication tells that the mail was displayed.
			Return True
		End Function

	End Class

End Namespace
