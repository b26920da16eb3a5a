' Fills an Excel workbook with placeholder values by driving Excel through late-bound COM
' automation. FillDocument attaches to a running Excel or starts one, and opens the file
' read-only. It then rewrites, for each worksheet, the cells whose formula or constant contains a
' brace, along with the three header parts. Afterwards it writes values into single-cell workbook
' names that match a placeholder. Alerts are off only while these edits run; Excel is then shown
' with the workbook active, and the COM references are released while Excel stays open.
Imports MiraRex.Utilities
Imports MiraRex.Utilities.Parsing

Namespace DocumentFilling

	Public Class MicrosoftExcelDocumentFiller
		Implements IDocumentFiller

		Public ReadOnly Property ProviderName() As String Implements IDocumentFiller.ProviderName
			Get
				Return "Microsoft Excel-Tabelle"
			End Get
		End Property

		''' <summary>
		''' Accepts the listed Excel workbook and template extensions, compared case-insensitively;
		''' an empty or Nothing extension throws instead of returning False.
		''' </summary>
		Public Function CanHandle(extensionWithoutDot As String) As Boolean Implements IDocumentFiller.CanHandle
			If String.IsNullOrEmpty(extensionWithoutDot) Then Throw New ArgumentNullException("extensionWithoutDot")
			Return String.Compare(extensionWithoutDot, "xlsx", True) = 0 OrElse String.Compare(extensionWithoutDot, "xlsm", True) = 0 OrElse String.Compare(extensionWithoutDot, "xlsb", True) = 0 OrElse String.Compare(extensionWithoutDot, "xltx", True) = 0 OrElse String.Compare(extensionWithoutDot, "xltm", True) = 0 OrElse String.Compare(extensionWithoutDot, "xls", True) = 0 OrElse String.Compare(extensionWithoutDot, "xlt", True) = 0 OrElse String.Compare(extensionWithoutDot, "xls", True) = 0
		End Function

		''' <summary>
		''' Maps a placeholder key onto the shape of a workbook name: letters and digits are
		''' uppercased and every other character becomes an underscore, e.g. "Kunde.Name" becomes
		''' "KUNDE_NAME".
		''' </summary>
		Private Shared Function NormalizeForExcelName(ByVal bookmark As String) As String
			Dim input As New System.Text.StringBuilder(), c As Char
			For Each c In bookmark
				If Char.IsLetterOrDigit(c) Then
					input.Append(Char.ToUpper(c))
				Else
					input.Append("_"c)
				End If
			Next
			Return input.ToString()
		End Function

		Private Sub ReplaceTextAndFormulaPlaceholders(ByVal sheet As Object, ByVal args As FillDocumentArgs)
			Dim cells As Object = sheet.Cells

			'Ersetzung in Formeln und Konstanten:
			Dim cell As Object = cells.Find(What:="{", LookAt:=2, SearchOrder:=1, MatchCase:=False, SearchFormat:=False)
			Dim visitedAddresses As New HashSet(Of String)()
			While Not cell Is Nothing
				Dim formula As String = cell.Formula
				Dim valueAssigned As Boolean = False
				' Only a cell whose whole formula is a single placeholder gets a typed value, e.g.
				' "{kunde}" is stripped of its braces and uppercased to "KUNDE" for the lookup.
				If formula.StartsWith("{") AndAlso formula.EndsWith("}") Then
					Dim name As String = formula.Substring(1, formula.Length - 2).ToUpper()
					If args.Values.ContainsKey(name) Then
						Dim value As PlaceholderNameValue = args.Values(name)
						Dim nativeValue As Object = value.NativeValue
						If nativeValue IsNot Nothing AndAlso Not Convert.IsDBNull(nativeValue) Then
							If TypeOf value.Field Is FieldTypes.TimeSpanTickField Then
								' Worked example: 12 hours is 432,000,000,000 ticks, divided by
								' 864,000,000,000 ticks per day gives 0.5.
								cell.Value = CDbl(nativeValue) / TimeSpan.TicksPerDay 'passend für Date der COM-Automation
								valueAssigned = True
							ElseIf Not TypeOf value.Field Is FieldTypes.EnumerationField AndAlso (TypeOf nativeValue Is Boolean OrElse TypeOf nativeValue Is Byte OrElse TypeOf nativeValue Is Int16 OrElse TypeOf nativeValue Is Int32 OrElse TypeOf nativeValue Is Int64 OrElse TypeOf nativeValue Is UInt16 OrElse TypeOf nativeValue Is UInt32 OrElse TypeOf nativeValue Is UInt64 OrElse TypeOf nativeValue Is Decimal OrElse TypeOf nativeValue Is Single OrElse TypeOf nativeValue Is Double OrElse TypeOf nativeValue Is Date) Then
								' Numbers, booleans and dates are written as native values so
								' Excel keeps them typed rather than as text.
								cell.Value = nativeValue
								valueAssigned = True
								' ansonsten übernimmt die automatische Ersetzung unten
							End If
						End If
					End If
				End If
				If Not valueAssigned Then
					' Text replacement also covers cells with text around a placeholder and
					' placeholders whose value is Nothing or DBNull; the formula is written back
					' only when it changed.
					Dim replaced As String = args.ReplacePlaceholders(formula, True, False, True)
					If formula <> replaced Then cell.Formula = replaced
				End If

				' Every processed address is kept, to detect FindNext returning a cell that was
				' already processed.
				Dim cellAddress As Object = cell.Address
				visitedAddresses.Add(CStr(cellAddress))
				cell = cells.FindNext(After:=cell)
				If cell IsNot Nothing AndAlso visitedAddresses.Contains(CStr(cell.Address)) Then
					' zusätzliche Sicherung gegen Endlosschleife - z.B. wenn FindNext unerwarteterweise sofort wieder den FirstCell findet
					cell = Nothing
				End If
			End While

		End Sub

		''' <summary>
		''' The replaced header text is assigned back through the ByRef parameter only when
		''' something changed.
		''' </summary>
		Private Sub ReplaceHeaderFooterPart(ByRef text As Object, ByVal args As FillDocumentArgs)
			Dim stringText As String = text.ToString()
			Dim replaced As String = args.ReplacePlaceholders(stringText, True, False, True)
			If stringText <> replaced Then text = replaced
		End Sub

		''' <summary>
		''' Only the left, center and right headers are processed; footers are left as they are.
		''' </summary>
		Private Sub ReplaceHeaderFooterPlaceholders(ByVal sheet As Object, ByVal args As FillDocumentArgs)
			Dim pageSetup As Object = sheet.PageSetup
			With pageSetup
				ReplaceHeaderFooterPart(.LeftHeader, args)
				ReplaceHeaderFooterPart(.CenterHeader, args)
				ReplaceHeaderFooterPart(.RightHeader, args)
			End With
		End Sub

		''' <summary>
		''' ersetzt (global) die zugewiesenen Werte der jeweiligen
		''' Bereichsname mit der Maske «Feldname» oder «Objektname.Feldname» im Feld "refersTo"
		''' </summary>
		Private Sub ReplaceNamedCells(ByVal workbook As Object, ByVal args As FillDocumentArgs)
			' Rebuilds the lookup under normalized keys so it matches workbook names; two keys
			' that normalize alike, e.g. "A.B" and "A_B", make Add throw.
			Dim values As New Dictionary(Of String, PlaceholderNameValue)()
			For Each kvp As KeyValuePair(Of String, PlaceholderNameValue) In args.Values
				values.Add(NormalizeForExcelName(kvp.Key), kvp.Value)
			Next

			Dim names As Object
			For Each names In workbook.Names
				Dim name As Object = names.Name.ToUpper()
				If values.ContainsKey(name) Then
					Dim range As Object = names.RefersToRange
					' Only names referring to exactly one cell are filled, and with the formatted
					' text rather than the native value.
					If range.Count = 1 Then
						range.Value = values(name).FormattedValue
					End If
				End If
			Next names
		End Sub

		Public Function FillDocument(args As FillDocumentArgs) As Boolean Implements IDocumentFiller.FillDocument
			If args Is Nothing Then Throw New ArgumentNullException("args")

			Dim application As Object = Nothing
			Dim workbook As Object = Nothing
			Try
				Try
					' Reuses a running Excel; GetObject throws when none is running, and a new
					' instance is started instead.
					application = GetObject(, "Excel.Application")
				Catch e As Exception
					application = CreateObject("Excel.Application")
				End Try

				' Read-only, so the template on disk is not saved over; the filled workbook stays
				' as an open document in Excel.
				workbook = application.Workbooks.Open(FileName:=args.FullPath, [ReadOnly]:=True)

				' Alerts are restored in the Finally below even when a replacement throws.
				application.DisplayAlerts = False
				Try
					For Each sheet As Object In workbook.Worksheets
						ReplaceTextAndFormulaPlaceholders(sheet, args)
						ReplaceHeaderFooterPlaceholders(sheet, args)
					Next sheet
					ReplaceNamedCells(workbook, args)

					' The workbook is shown, and the flag set, only after every replacement
					' succeeded; an exception skips both.
					application.Visible = True
					workbook.Windows(1).Visible = True
					workbook.Activate()

					args.DocumentWasOpenedInTargetApplication = True

				Finally
					application.DisplayAlerts = True
				End Try

			Finally
				' Releases the COM references on every path; Excel itself is not closed here.
				If workbook IsNot Nothing Then
					If System.Runtime.InteropServices.Marshal.IsComObject(workbook) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(workbook)
					workbook = Nothing
				End If
				If application IsNot Nothing Then
					If System.Runtime.InteropServices.Marshal.IsComObject(application) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(application)
					application = Nothing
				End If
			End Try

			' Returns True whenever no exception escapes; whether the workbook was shown is
			' reported through DocumentWasOpenedInTargetApplication.
			Return True
		End Function ' FillDocument

	End Class

End Namespace
