' Fills placeholders in a Word document through late-bound COM automation. FillDocument attaches
' to a running Word instance or starts one, opens the file read-only, runs the fill passes and
' leaves the document showing to the user. V2FillAllPlaceholdersUsingSearchAndSet runs the passes
' in a fixed order: legacy form fields, content controls, bookmarks and {name} text, then text
' boxes and the headers and footers of every story. The legacy pass records form field names so
' that the bookmark passes leave those bookmarks alone. Every pass reports its timing through a
' shared stopwatch stack and records a failing field in args.RemarksFromFiller rather than
' aborting.
Imports System.Runtime.InteropServices
Imports MiraRex.Utilities

Namespace DocumentFilling
	''' <summary>
	''' Keeps no state between calls apart from the stopwatch stack, which FillDocument clears at
	''' its start.
	''' </summary>
	Public Class MicrosoftWordDocumentFiller
		Implements IDocumentFiller

#Region "Interface"

		Public ReadOnly Property ProviderName() As String Implements IDocumentFiller.ProviderName
			Get
				Return "Microsoft Word-Dokument"
			End Get
		End Property

		''' <summary>
		''' Compares the extension case-insensitively against doc, docx, dot and dotx, so "DOCX"
		''' yields True and "docm" yields False. Null or empty input throws ArgumentNullException
		''' rather than returning False.
		''' </summary>
		Public Overloads Function CanHandle(ByVal extensionWithoutDot As String) As Boolean Implements IDocumentFiller.CanHandle
			If String.IsNullOrEmpty(extensionWithoutDot) Then
				Throw New ArgumentNullException("extensionWithoutDot")
			Else
				Return String.Compare(extensionWithoutDot, "doc", True) = 0 _
					OrElse String.Compare(extensionWithoutDot, "docx", True) = 0 _
					OrElse String.Compare(extensionWithoutDot, "dot", True) = 0 _
					OrElse String.Compare(extensionWithoutDot, "dotx", True) = 0
			End If
		End Function

		''' <summary>
		''' Returns True whenever it completes. Any exception reaches the caller after the finally
		''' block has released the COM references.
		''' </summary>
		Public Overloads Function FillDocument(ByVal args As FillDocumentArgs) As Boolean Implements IDocumentFiller.FillDocument
			If args Is Nothing Then
				Throw New ArgumentNullException("args")
			End If

			' The stack is an instance field, so entries left by an earlier call that threw
			' partway through a measurement would otherwise pair with this run's pops.
			myStopwatches.Clear()

			' Keys are normalized to the bookmark form before any pass sees them. Two keys that
			' normalize alike, such as "a-b" and "a b", both become "A_B", and the second Add
			' throws ArgumentException.
			Dim placeholderValues As New Dictionary(Of String, PlaceholderNameValue)
			For Each p As KeyValuePair(Of String, PlaceholderNameValue) In args.Values
				placeholderValues.Add(NormalizeForWordBookmark(p.Key), p.Value)
			Next

			Dim wordApplication As Object = Nothing
			Dim wordDocument As Object = Nothing

			Try
				' GetObject with no path attaches to a Word that is already running. When none is
				' running it throws, and CreateObject starts a new instance.
				Try
					wordApplication = GetObject(, "Word.Application")
				Catch ex As Exception
					wordApplication = CreateObject("Word.Application")
				End Try

				StartTimeMeasuring(args, "Verbinde mit Word-Dokument")
				' The file is opened read-only, so filling changes only the copy open in Word and
				' not the file at args.FullPath.
				wordDocument = wordApplication.Documents.Open(FileName:=args.FullPath, ReadOnly:=True)
				StopTimeMeasuring(args)

				V2FillAllPlaceholdersUsingSearchAndSet(args, placeholderValues, wordDocument)

				wordApplication.Visible = True
				wordApplication.Activate()
				args.DocumentWasOpenedInTargetApplication = True
			Finally
				If wordDocument IsNot Nothing Then
					If Marshal.IsComObject(wordDocument) Then Marshal.FinalReleaseComObject(wordDocument)
					wordDocument = Nothing
				End If

				If wordApplication IsNot Nothing Then
					If Marshal.IsComObject(wordApplication) Then Marshal.FinalReleaseComObject(wordApplication)
					wordApplication = Nothing
				End If
			End Try

			Return True
		End Function

#End Region

		''' <summary>
		''' Uppercases letters and digits and turns every other character into an underscore, so
		''' "Kunden-Nr." becomes "KUNDEN_NR_".
		''' </summary>
		Private Shared Function NormalizeForWordBookmark(ByVal placeholderName As String) As String
			Dim normalized As New System.Text.StringBuilder()
			For Each ch As Char In placeholderName
				If Char.IsLetterOrDigit(ch) Then
					normalized.Append(Char.ToUpper(ch))
				Else
					normalized.Append("_"c)
				End If
			Next

			Return normalized.ToString()
		End Function

#Region "V2-Code"

		''' <summary>
		''' Start and Stop calls must nest like brackets. Each StartTimeMeasuring pushes a running
		''' stopwatch with its label, and each StopTimeMeasuring pops the newest one. A missing Stop
		''' pairs later stops with the wrong label, and an extra Stop throws
		''' InvalidOperationException on the empty stack.
		''' </summary>
		Private myStopwatches As New Stack(Of Tuple(Of Stopwatch, [String]))()

		Private Sub StartTimeMeasuring(ByVal args As FillDocumentArgs, ByVal text As String)
			Dim sw As New Stopwatch()
			args.DiagnosticMessages.Start(text & " beginnt")
			myStopwatches.Push(New Tuple(Of Stopwatch, [String])(sw, text))
			sw.Start()
		End Sub

		''' <summary>
		''' The popped stopwatch is not stopped; its elapsed time is read at the pop and written
		''' with N0 grouping, such as "1,234 ms" in an English culture.
		''' </summary>
		Private Sub StopTimeMeasuring(ByVal args As FillDocumentArgs)
			Dim tup = myStopwatches.Pop()
			args.DiagnosticMessages.Finish([String].Format("{0} dauerte {1:N0} ms", tup.Item2, tup.Item1.ElapsedMilliseconds))
		End Sub

		''' <summary>
		''' Works like the other overload but also reports how many placeholders the measured pass
		''' filled.
		''' </summary>
		Private Sub StopTimeMeasuring(ByVal args As FillDocumentArgs, ByVal itemCount As Integer)
			Dim tup = myStopwatches.Pop()
			args.DiagnosticMessages.Finish([String].Format("{0} dauerte {1:N0} ms und füllte {2:N0} Platzhalter", tup.Item2, tup.Item1.ElapsedMilliseconds, itemCount))
		End Sub

		''' <summary>
		''' Replaces each {name} occurrence in range. The braces are stripped and the rest is
		''' uppercased, so "{Name}" is looked up as "NAME" in args.Values as passed in, not in the
		''' normalized copy. A name without a value is replaced by an empty string and still
		''' counted. The four numbers only label the diagnostic message.
		''' </summary>
		Private Sub V2FillTextPlaceholders(ByVal range As Object, ByVal args As FillDocumentArgs, ByVal storyRangeNumber As Integer, ByVal sectionNumber As Integer, ByVal headerNumber As Integer, ByVal footerNumber As Integer)
			StartTimeMeasuring(args, [String].Format("StoryRange {0:N0} Section {1:N0} Header {2:N0} Footer {3:N0} {{}}-Text suchen und setzen [V2FillTextPlaceholders]", storyRangeNumber, sectionNumber, headerNumber, footerNumber))

			Dim numberOfPlaceholdersFound As Integer
			' The shortest possible match, such as "{x}", has three characters, so shorter ranges
			' are skipped without searching.
			If range.Text.Length > 2 Then
				' Alle name {name}-Platzhalter suchen
				Dim occurence As Object = range.Duplicate
				With occurence.Find
					.ClearAllFuzzyOptions()
					.ClearFormatting()
					' In Word wildcard syntax this pattern matches an opening brace, one or more
					' characters that are not braces, and a closing brace. In "{a{b}" it therefore
					' matches only "{b}".
					.Text = "[{][!{}]@[}]"	  ' "name {name} "
					.Forward = True
					.Wrap = 0
					.MatchWildcards = True
					Try
						' Execute moves occurence onto the next match and returns False when no
						' match remains. A COMException from Find ends the whole search but keeps
						' the replacements already made.
						While .Execute AndAlso occurence IsNot Nothing AndAlso occurence.Text IsNot Nothing
							Dim normalized As [String] = DirectCast(occurence.Text, [String]).Replace("{", [String].Empty).Replace("}", [String].Empty).ToUpper()
							Dim formattedValue As String
							Dim name As [String]
							If args.Values.ContainsKey(normalized) Then
								Dim pnv As PlaceholderNameValue = args.Values(normalized)
								formattedValue = pnv.FormattedValue
								name = pnv.Name
							Else
								formattedValue = [String].Empty
								name = normalized
							End If
							Try
								' Assigning Text replaces the braces together with the name. A
								' failure is logged and noted for this placeholder, and the loop
								' goes on.
								occurence.Text = formattedValue
								numberOfPlaceholdersFound += 1
							Catch comex1 As COMException
								Logging.Log(comex1)
								args.RemarksFromFiller.Add("Text-Platzhalter '" & name & "': " & comex1.Message)
							End Try
							' The found range is collapsed before the next Execute, so the search
							' carries on from that point instead of matching the same text again.
							occurence.Collapse(0)
						End While
					Catch comex2 As COMException
						args.DiagnosticMessages.Message("Find.Execute: " & comex2.Message)
						Logging.Log(comex2)
					End Try
				End With
			End If

			StopTimeMeasuring(args, numberOfPlaceholdersFound)
		End Sub

		''' <summary>
		''' Sets the text of each bookmark in range whose uppercased name is a key of
		''' normalizedValues. Bookmarks whose exact name the legacy pass recorded are skipped,
		''' because that pass handles them through FormFields.
		''' </summary>
		Private Sub V2FillBookmarkPlaceholders(ByVal range As Object, ByVal args As FillDocumentArgs, ByVal normalizedValues As Dictionary(Of String, PlaceholderNameValue), ByVal legacyFormFieldBookmarkNames As HashSet(Of String))
			StartTimeMeasuring(args, "Textmarken durchlaufen [V2FillBookmarkPlaceholders]")
			Dim numberOfPlaceholdersFound As Integer
			For Each bookmark As Object In range.Bookmarks
				Dim name As [String] = bookmark.Name.ToString()
				Dim nameUpper As String = name.ToUpper()
				If normalizedValues.ContainsKey(nameUpper) AndAlso Not legacyFormFieldBookmarkNames.Contains(name) Then
					Dim pnv As PlaceholderNameValue = normalizedValues(nameUpper)
					Try
						bookmark.Range.Text = pnv.FormattedValue
						numberOfPlaceholdersFound += 1
					Catch comex As COMException
						Logging.Log(comex)
						args.RemarksFromFiller.Add("Textmarken-Platzhalter '" & pnv.Name & "': " & comex.Message)
					End Try
				End If
			Next

			StopTimeMeasuring(args, numberOfPlaceholdersFound)
		End Sub

		''' <summary>
		''' Visits each legacy form field and records its name, matched or not, in
		''' legacyFormFieldBookmarkNames, so this pass must run before any bookmark pass. The field
		''' type decides how the value is applied.
		''' </summary>
		Private Sub V2FillLegacyFormFieldPlaceholders(ByVal document As Object, ByVal args As FillDocumentArgs, ByVal normalizedValues As Dictionary(Of String, PlaceholderNameValue), ByVal legacyFormFieldBookmarkNames As HashSet(Of String))
			StartTimeMeasuring(args, "Legacy-Formularfelder durchlaufen [V2FillLegacyFormFieldPlaceholders]")
			Dim numberOfPlaceholdersFound As Integer
			For Each ff As Object In document.FormFields
				Dim name As [String] = ff.Name.ToString()
				Dim nameUpper As String = name.ToUpper()
				legacyFormFieldBookmarkNames.Add(name)

				If normalizedValues.ContainsKey(nameUpper) Then
					Dim pnv As PlaceholderNameValue = normalizedValues(nameUpper)

					Try
						Dim formType As Object = ff.Type
						If formType = 70 Then
							' 70 = wdFieldFormTextInput
							' Formular-Textfeld

							ff.Result = pnv.FormattedValue
							numberOfPlaceholdersFound += 1
						ElseIf formType = 71 Then
							' 71 = wdFieldFormCheckBox
							' Checkbox

							If pnv.FormattedValue = "nein" OrElse pnv.FormattedValue.Length = 0 Then
								' Only "nein" or an empty value clears the box. Any other value,
								' such as "ja", checks it.
								ff.CheckBox.Value = 0
							Else
								ff.CheckBox.Value = 1
							End If

							numberOfPlaceholdersFound += 1
						ElseIf formType = 83 Then
							' 83 = wdFieldFormDropDown
							' Dropdown-Feld

							Dim dropDown As Object = ff.DropDown
							' Entry names are compared case-insensitively, and the first match
							' selects that entry by its index. When nothing matches, the field
							' stays as it was, is not counted and gets no remark.
							For Each item As Object In dropDown.ListEntries
								If [String].Compare(item.Name, pnv.FormattedValue, True) = 0 Then
									dropDown.Value = item.Index
									numberOfPlaceholdersFound += 1
									Exit For
								End If
							Next
						Else
							' Any other field type gets a remark and is not counted.
							args.RemarksFromFiller.Add("Formularfeld-Platzhalter '" & pnv.Name & "': Unbekannter Formularfeld-Typ")
						End If
					Catch comex As COMException
						Logging.Log(comex)
						args.RemarksFromFiller.Add("Formularfeld-Platzhalter '" & pnv.Name & "': " & comex.Message)
					End Try
				End If
			Next

			StopTimeMeasuring(args, numberOfPlaceholdersFound)
		End Sub

		''' <summary>
		''' Matches each content control by its uppercased Title first, and by its Tag only when the
		''' title finds no value. Each control is timed in its own nested measurement.
		''' </summary>
		Private Sub V2FillNewFormFieldPlaceholders(ByVal document As Object, ByVal args As FillDocumentArgs, ByVal normalizedValues As Dictionary(Of String, PlaceholderNameValue))
			StartTimeMeasuring(args, "Inhaltssteuerelement-Formularfelder durchlaufen [V2FillNewFormFieldPlaceholders]")
			Dim numberOfPlaceholdersFound As Integer
			Dim contentControls As Object = Nothing

			Try
				contentControls = document.ContentControls
			Catch ex As MissingMemberException
				Logging.Log(ex)
				args.RemarksFromFiller.Add("Diese Version von Microsoft Word unterstützt keine Inhaltssteuerelement-Formularfelder.")
			End Try

			If contentControls IsNot Nothing Then
				Dim countOfContentControl As Integer
				For Each sdt As Object In document.ContentControls
					countOfContentControl += 1
					StartTimeMeasuring(args, [String].Format("ContentControl {0:N0}", countOfContentControl))

					Dim value As PlaceholderNameValue = Nothing

					Dim countOfPlaceholderFound As Integer = 0

					Dim title As Object = sdt.Title
					If title IsNot Nothing Then
						Dim titleU As String = title.ToString().ToUpper()
						' Keys were normalized with underscores, so a title such as "Kunden Nr"
						' (uppercased "KUNDEN NR") does not match the key "KUNDEN_NR".
						If normalizedValues.ContainsKey(titleU) Then
							value = normalizedValues(titleU)
						End If
					End If

					If value Is Nothing Then
						Dim tag As Object = sdt.Tag
						If sdt.Tag IsNot Nothing Then
							Dim tagU As String = tag.ToString().ToUpper()
							If normalizedValues.ContainsKey(tagU) Then
								value = normalizedValues(tagU)
							End If
						End If
					End If

					If value IsNot Nothing Then
						Try
							Dim contentControlType As Object = sdt.Type
							' These three types take the value as plain range text.
							If contentControlType = 1 OrElse contentControlType = 0 OrElse contentControlType = 6 Then
								sdt.Range.Text = value.FormattedValue
								countOfPlaceholderFound += 1
							ElseIf contentControlType = 8 Then
								' 8 = wdContentControlCheckBox
								' Checkbox

								If value.FormattedValue = "nein" OrElse value.FormattedValue.Length = 0 Then
									sdt.Checked = False
								Else
									sdt.Checked = True
								End If

								countOfPlaceholderFound += 1
							ElseIf contentControlType = 4 OrElse contentControlType = 3 Then
								' 4 = wdContentControlDropdownList
								' Dropdown-Feld
								' 3 = wdContentControlComboBox
								' Kombinationsfeld

								For Each item As Object In sdt.DropdownListEntries
									' The control is set only when an entry's display text or
									' value equals the value, ignoring case. The text written is
									' the value as passed, not the entry's own text.
									If [String].Compare(item.Text, value.FormattedValue, True) = 0 _
												OrElse [String].Compare(item.Value, value.FormattedValue, True) = 0 Then
										sdt.Range.Text = value.FormattedValue
										countOfPlaceholderFound += 1
										Exit For
									End If
								Next
							Else
								args.RemarksFromFiller.Add("Formularfeld-Platzhalter '" & value.Name & "': Unbekannter Formularfeld-Typ")
							End If
						Catch comex As COMException
							Logging.Log(comex)
							args.RemarksFromFiller.Add("Formularfeld-Platzhalter '" & value.Name & "': " & comex.Message)
						End Try
					End If

					' This control's count of 0 or 1 is added to the total before its own
					' measurement is closed, which keeps the stack balanced.
					numberOfPlaceholdersFound += countOfPlaceholderFound
					StopTimeMeasuring(args)
				Next
			End If

			StopTimeMeasuring(args, numberOfPlaceholdersFound)
		End Sub

		''' <summary>
		''' Runs the text pass and the bookmark pass on the text range of each shape in range that
		''' has text. Each shape gets a nested measurement inside the pass measurement that is
		''' closed at the end.
		''' </summary>
		Private Sub V2FillShapeRangePlaceholders(ByVal range As Object, ByVal args As FillDocumentArgs, ByVal normalizedValues As Dictionary(Of String, PlaceholderNameValue), ByVal legacyFormFieldBookmarkNames As HashSet(Of String), ByVal storyRangeNumber As Integer, ByVal sectionNumber As Integer, ByVal headerNumber As Integer, ByVal footerNumber As Integer)
			StartTimeMeasuring(args, "Textfelder durchlaufen [V2FillShapeRangePlaceholders]")

			Try
				Dim shapeCounter As Integer
				For Each shape As Object In range.ShapeRange
					shapeCounter += 1
					StartTimeMeasuring(args, [String].Format("ShapeRange {0:N0}", shapeCounter))
					' A shape without text, such as a picture, refuses its text frame; the next
					' shapes are still filled.
					Try
						Dim textFrame As Object = shape.TextFrame
						If textFrame IsNot Nothing AndAlso textFrame.HasText Then
							Dim tr As Object = textFrame.TextRange
							V2FillTextPlaceholders(tr, args, storyRangeNumber, sectionNumber, headerNumber, footerNumber)
							V2FillBookmarkPlaceholders(tr, args, normalizedValues, legacyFormFieldBookmarkNames)
						End If
					Catch comex As COMException
						args.RemarksFromFiller.Add(comex.Message)
					End Try
					StopTimeMeasuring(args)
				Next
			Catch ex As InvalidOperationException
				Logging.Log(ex)
				args.RemarksFromFiller.Add("Diese Version von Microsoft Word unterstützt noch keine ShapeRanges.")
			Catch comex As COMException
				args.RemarksFromFiller.Add(comex.Message)
			End Try

			StopTimeMeasuring(args)
		End Sub

		''' <summary>
		''' Legacy form fields come first so that their names are known before the bookmark pass.
		''' Content controls, document bookmarks, {name} text and shapes in the main range follow,
		''' and then every story range with its sections, headers and footers.
		''' </summary>
		Private Sub V2FillAllPlaceholdersUsingSearchAndSet(ByVal args As FillDocumentArgs, ByVal normalizedValues As Dictionary(Of String, PlaceholderNameValue), ByVal document As Object)
			' Legacy-Formularfelder durchlaufen:
			Dim legacyFormFieldBookmarkNames As New HashSet(Of String)()
			V2FillLegacyFormFieldPlaceholders(document, args, normalizedValues, legacyFormFieldBookmarkNames)

			' Inhaltssteuerelement-Formularfelder durchlaufen:
			V2FillNewFormFieldPlaceholders(document, args, normalizedValues)

			V2FillBookmarkPlaceholders(document.Range, args, normalizedValues, legacyFormFieldBookmarkNames)

			' These counters only label diagnostic messages. All of them are 0 in the first text
			' pass and the first shape pass.
			Dim storyRangeNumber As Integer
			Dim sectionNumber As Integer
			Dim headerNumber As Integer
			Dim footerNumber As Integer

			V2FillTextPlaceholders(document.Range, args, storyRangeNumber, sectionNumber, headerNumber, footerNumber)

			' Word selbst anzeigen, damit Benutzer sieht, dass jetzt etwas passiert
			document.Application.Visible = True
			' OpenForms(0) is the first open form of this application, so at least one form must
			' be open. Invoke runs Activate on that form's thread and waits for it to finish.
			Dim wordForm As System.Windows.Forms.Form = System.Windows.Forms.Application.OpenForms(0)
			wordForm.Invoke(Sub() wordForm.Activate())

			V2FillShapeRangePlaceholders(document.Range, args, normalizedValues, legacyFormFieldBookmarkNames, storyRangeNumber, sectionNumber, headerNumber, footerNumber)

			' For each story, each section's range gets the {name} text pass again, and each
			' header and footer gets both the text pass and the shape pass.
			For Each storyRange As Object In document.StoryRanges
				storyRangeNumber += 1
				StartTimeMeasuring(args, [String].Format("StoryRange {0:N0}", storyRangeNumber))

				For Each section As Object In storyRange.Sections
					sectionNumber += 1
					V2FillTextPlaceholders(section.Range, args, storyRangeNumber, sectionNumber, headerNumber, footerNumber)

					' Header and footer numbers restart in each section, while sectionNumber keeps
					' counting across stories.
					headerNumber = 0
					footerNumber = 0
					For Each header As Object In section.Headers
						headerNumber += 1
						V2FillTextPlaceholders(header.Range, args, storyRangeNumber, sectionNumber, headerNumber, footerNumber)
						V2FillShapeRangePlaceholders(header.Range, args, normalizedValues, legacyFormFieldBookmarkNames, storyRangeNumber, sectionNumber, headerNumber, footerNumber)
					Next

					' headerNumber is reset before the footers. A section with three headers and
					' three footers therefore logs Header 1–3 Footer 0, then Header 0 Footer 1–3.
					headerNumber = 0
					For Each footer As Object In section.Footers
						footerNumber += 1
						V2FillTextPlaceholders(footer.Range, args, storyRangeNumber, sectionNumber, headerNumber, footerNumber)
						V2FillShapeRangePlaceholders(footer.Range, args, normalizedValues, legacyFormFieldBookmarkNames, storyRangeNumber, sectionNumber, headerNumber, footerNumber)
					Next
				Next

				StopTimeMeasuring(args)
			Next
		End Sub

#End Region
	End Class
End Namespace
