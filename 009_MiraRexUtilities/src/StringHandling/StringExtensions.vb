' Replaces, normalizes and cleans up text values. SubstringReplacer holds a set of search strings
' and one replacement. Its ProcessString applies the first search string it finds in the input,
' either at the last occurrence or at every occurrence, and can route the work through
' ReplaceAndKeepCase. ReplaceAndKeepCase uses ExpandShortcutCaseSensitive to carry the casing of
' the matched text into the replacement. The module's other functions are independent helpers:
' keeping letters and digits, removing substrings, transliterating umlauts, capitalizing words,
' truncating, removing a prefix and extracting an e-mail address from free-form or URL-encoded
' text.
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Namespace StringHandling

	''' <summary>
	''' Defines methods that replace substrings in text values.
	''' </summary>
	Public Class SubstringReplacer

		Private mySearchStrings As String()
		Private myReplaceString As String
		Private myIgnoreCaseOnSearch As Boolean
		Private myKeepCaseOnReplace As Boolean
		Private myLastOccuranceOnly As Boolean

		Public Sub New(ByVal searchStrings As String(), _
		  ByVal replaceString As String, _
		  ByVal ignoreCaseOnSearch As Boolean, _
		  ByVal keepCaseOnReplace As Boolean, _
		  ByVal lastOccuranceOnly As Boolean)
			' An empty array is rejected with the same exception type as a missing one.
			If searchStrings Is Nothing OrElse searchStrings.Length = 0 Then
				Throw New ArgumentNullException("searchStrings")
			End If
			If replaceString Is Nothing Then
				Throw New ArgumentNullException("replaceString")
			End If
			' Empty search strings are rejected up front, because an empty string would match at
			' index 0 of every input.
			For Each item As String In searchStrings
				If String.IsNullOrEmpty(item) Then
					Throw New ArgumentException("searchStrings must contain " + _
					  "non-empty strings only.", "searchStrings")
				End If
			Next
			mySearchStrings = searchStrings
			myReplaceString = replaceString
			myIgnoreCaseOnSearch = ignoreCaseOnSearch
			myKeepCaseOnReplace = keepCaseOnReplace
			myLastOccuranceOnly = lastOccuranceOnly
		End Sub

		Public Function ProcessString(ByVal value As String) As String
			If value.Length > 0 Then
				Dim baseString As String = value
				' For a case-insensitive search, both the input copy and each search string are
				' lowercased, and the indexes found in baseString are then used on the unchanged
				' value.
				If myIgnoreCaseOnSearch Then baseString = baseString.ToLower
				For Each searchString As String In mySearchStrings
					Dim realSearchString As String = searchString
					If myIgnoreCaseOnSearch Then realSearchString = realSearchString.ToLower
					Dim index As Integer
					' Last-occurrence mode rebuilds the text as the part before the match plus a
					' replaced tail, and only the tail from the match onward is processed.
					If Me.myLastOccuranceOnly Then
						index = baseString.LastIndexOf(realSearchString)
						If index <> NotInString Then
							' Handle replacements in case LastOccuranceOnly = True
							Dim builder As New StringBuilder
							builder.Append(value.Substring(0, index))
							value = value.Substring(index)
							If myKeepCaseOnReplace Then
								builder.Append(ReplaceAndKeepCase( _
								  value, _
								  realSearchString, _
								  myReplaceString, _
								  myIgnoreCaseOnSearch))
							Else
								' Without case keeping, the tail loses exactly the search string's
								' length. For example, search "str." in "Hauptstr. 5" with
								' replacement "strasse" yields "Hauptstrasse 5".
								builder.Append(myReplaceString + _
								  value.Substring( _
								  realSearchString.Length))
							End If
							value = builder.ToString
						End If
					Else
						index = baseString.IndexOf(realSearchString)
						If index <> NotInString Then
							' Handle replacements in case LastOccuranceOnly = False
							If myKeepCaseOnReplace Then
								value = ReplaceAndKeepCase( _
								  value, _
								  realSearchString, _
								  myReplaceString, _
								  myIgnoreCaseOnSearch)
							Else
								' The pattern is escaped and every "$" in the replacement is
								' doubled, so both are taken literally. Every occurrence is
								' replaced, with IgnoreCase when case-insensitive search is on.
								value = Regex.Replace(value, _
								  Regex.Escape(searchString), _
								  myReplaceString.Replace("$", "$$"), _
								  If(myIgnoreCaseOnSearch, RegexOptions.IgnoreCase, RegexOptions.None))
							End If
						End If
					End If
					' Only the first search string that is found is applied, and the remaining
					' search strings are not tried.
					If index >= 0 Then Exit For
				Next
			End If
			Return value
		End Function

	End Class


	Public Module StringExtensions

		''' <summary>
		''' The value that IndexOf and LastIndexOf return when nothing is found.
		''' </summary>
		Public Const NotInString As Integer = -1

		''' <summary>
		''' Replaces a substring ignoring case but keeping case in modified string.
		''' </summary>
		''' <param name="value">
		''' The string to be processed.
		''' </param>
		''' <param name="searchFor">
		''' The substring to be replaced.
		''' </param>
		''' <param name="replaceBy">
		''' The substring to replace searchFor.
		''' </param>
		''' <param name="ignoreCaseOnSearch">
		''' True in case the search for searchFor should ignore case, false otherwise.
		''' </param>
		''' <returns>
		''' value with all substrings searchFor replaced by replaceBy, ignoring case on
		''' match, but case safe else.
		''' </returns>
		Public Function ReplaceAndKeepCase( _
		  ByVal value As String, _
		  ByVal searchFor As String, _
		  ByVal replaceBy As String, _
		  ByVal ignoreCaseOnSearch As Boolean) As String

			Dim searchForLength As Integer = searchFor.Length
			Dim replaceByLength As Integer = replaceBy.Length

			' Find case insensitive target.
			Dim source As String = value
			' When ignoring case, only the source copy is lowercased here, so searchFor must
			' arrive lowercased, as ProcessString supplies it; the search is ordinal.
			If ignoreCaseOnSearch Then source = source.ToLower
			Dim myStringBuilder As New StringBuilder
			Dim iSourceIndex As Integer = source.IndexOf(searchFor, StringComparison.Ordinal)
			While iSourceIndex <> NotInString
				If iSourceIndex > 0 Then
					myStringBuilder.Append(value.Substring(0, iSourceIndex))
				End If
				source = source.Substring(iSourceIndex)
				value = value.Substring(iSourceIndex)

				' iSourceShift shows the size of the replacement.
				Dim replacementSearch As Integer = source.IndexOf(replaceBy, StringComparison.Ordinal)
				Dim iSourceShift As Integer
				If replacementSearch = NotInString Then
					iSourceShift = searchForLength
				Else
					iSourceShift = replaceByLength
				End If

				' The matched characters are merged into the replacement, keeping the input's
				' casing wherever a character agrees with the replacement case-insensitively.
				myStringBuilder.Append(ExpandShortcutCaseSensitive(value.Substring(0, iSourceShift), replaceBy))

				' Unless the replacement starts at the match, every branch below yields
				' searchForLength, so exactly the matched text is skipped. For example, "Hauptstr.
				' 5" with searchFor "str." and replaceBy "strasse" gives prefix "Haupt", merged
				' text "strasse", a skip of 4 and tail " 5".
				If replacementSearch <> 0 Then
					If replaceByLength = searchForLength Then
						iSourceShift = replaceByLength
					ElseIf replaceByLength > searchForLength Then
						iSourceShift = Math.Min(replaceByLength, searchForLength)
					Else
						iSourceShift = Math.Max(replaceByLength, searchForLength)
					End If
				End If

				source = source.Substring(iSourceShift)
				value = value.Substring(iSourceShift)

				iSourceIndex = source.IndexOf(searchFor, StringComparison.Ordinal)
			End While

			' Text after the last match is appended unchanged.
			If value.Length > 0 Then myStringBuilder.Append(value)

			Return myStringBuilder.ToString
		End Function

		''' <summary>
		''' Removes all the characters in text which are not a letter or a digit.
		''' </summary>
		''' <param name="value">
		''' The text to be converted into a string of letters and digits only.
		''' </param>
		''' <returns>
		''' A string containing only letters and digits.
		''' </returns>
		Public Function LettersAndDigits(ByVal value As String) As String
			Dim myStringBuilder As New StringBuilder
			' Nothing or an empty input yields an empty string.
			If Not String.IsNullOrEmpty(value) Then
				For i As Integer = 0 To value.Length - 1
					If Char.IsLetterOrDigit(value.Chars(i)) Then
						myStringBuilder.Append(value.Chars(i))
					End If
				Next
			End If
			Return myStringBuilder.ToString
		End Function

		''' <summary>
		''' Removes the supplied substrings from the source string.
		''' </summary>
		''' <param name="value">
		''' The source string.
		''' </param>
		''' <param name="substrings">
		''' A ParamArray of substrings to be removed from value.
		''' </param>
		Public Function RemoveSubstrings(ByVal value As String, ByVal ParamArray substrings As String()) As String
			Dim result As String = value
			' Each substring is removed from the result of the previous removal, so a removal can
			' expose new matches. "aabb" with "ab" once gives "ab", and with "ab" twice gives "".
			For Each substring As String In substrings
				result = result.Replace(substring, String.Empty)
			Next
			Return result
		End Function

		''' <summary>
		''' Expands shortcut to fullName. Does respect casing.
		''' </summary>
		''' <param name="shortcut">
		''' Text to be expanded.
		''' </param>
		''' <param name="fullName">
		''' The text to expand to.
		''' </param>
		''' <returns>
		''' The expanded string.
		''' </returns>
		Public Function ExpandShortcutCaseSensitive(ByVal shortcut As String, _
		ByVal fullName As String) As String
			Dim length As Integer = Math.Min(shortcut.Length, fullName.Length)
			Dim myStringBuilder As New StringBuilder
			' Up to the shorter length, each position takes the shortcut's character where it
			' matches the full name's case-insensitively, otherwise the full name's. The rest of
			' fullName is then appended, so ("STR.", "strasse") gives "STRasse".
			For i As Integer = 0 To length - 1
				Dim cShortcut As String = shortcut.Chars(i)
				Dim cFullName As String = fullName.Chars(i)
				If cShortcut.ToLower = cFullName.ToLower Then
					myStringBuilder.Append(cShortcut)
				Else
					myStringBuilder.Append(cFullName)
				End If
			Next
			If length < fullName.Length Then
				myStringBuilder.Append(fullName.Substring(length))
			End If
			Return myStringBuilder.ToString
		End Function

		<System.Runtime.CompilerServices.Extension()> _
		Public Function ReplaceUmlautsAndDiacritics(ByVal text As String) As String
			If text Is Nothing Then Throw New ArgumentNullException( _
			  NameOf(text))
			Dim builder As New System.Text.StringBuilder
			For i As Integer = 0 To text.Length - 1
				Select Case text.Chars(i)
					Case "ä"c
						builder.Append("ae")
					Case "ö"c
						builder.Append("oe")
					Case "ü"c
						builder.Append("ue")
					Case "ß"c
						builder.Append("ss")
					Case "Ä"c
						' A capital umlaut followed by a lowercase letter becomes title case
						' ("Äpfel" to "Aepfel"); otherwise both letters are capitals ("ÄRGER" to
						' "AERGER").
						If i <= text.Length - 2 AndAlso Char.IsLower(text.Chars(i + 1)) Then
							builder.Append("Ae")
						Else
							builder.Append("AE")
						End If
					Case "Ö"c
						If i <= text.Length - 2 AndAlso Char.IsLower(text.Chars(i + 1)) Then
							builder.Append("Oe")
						Else
							builder.Append("OE")
						End If
					Case "Ü"c
						If i <= text.Length - 2 AndAlso Char.IsLower(text.Chars(i + 1)) Then
							builder.Append("Ue")
						Else
							builder.Append("UE")
						End If
					Case Else
						' Decomposing to FormD and keeping only the first char drops combining
						' accents, so "é" becomes "e". Surrogate chars are copied without
						' normalizing.
						Dim sNormalized As String = If(Char.IsSurrogate(text.Chars(i)), _
						  text.Substring(i, 1), text.Substring(i, 1).Normalize(System.Text.NormalizationForm.FormD))
						builder.Append(sNormalized.Chars(0))
				End Select
			Next
			Return builder.ToString
		End Function

		Public Function ToMixedCase(ByVal value As String, _
		  ByVal keepUppercaseLetters As Boolean) As String
			If value Is Nothing Then Throw New ArgumentNullException( _
				NameOf(value))

			Dim builder As New StringBuilder
			' Any non-letter starts a new word, so "hans-PETER müller" gives "Hans-Peter Müller",
			' or "Hans-PETER Müller" when keepUppercaseLetters is True.
			Dim nextIsFirstLetter As Boolean = True
			For i As Integer = 0 To value.Length - 1
				Dim c As Char = value.Chars(i)
				If Char.IsLetter(c) Then
					If nextIsFirstLetter Then
						builder.Append(Char.ToUpper(c, System.Globalization.CultureInfo.CurrentCulture))
						nextIsFirstLetter = False
					Else
						If keepUppercaseLetters Then
							builder.Append(c)
						Else
							builder.Append(Char.ToLower(c, System.Globalization.CultureInfo.CurrentCulture))
						End If
					End If
				Else
					builder.Append(c)
					nextIsFirstLetter = True
				End If
			Next
			Return builder.ToString
		End Function

		Public Function ToMixedCase(ByVal value As String) As String
			Return ToMixedCase(value, False)
		End Function

		Public Function TrimToMaxLength(ByVal value As String, ByVal maxLength As Integer) As String
			If value Is Nothing Then Throw New ArgumentNullException("value")
			' A maxLength of 0 returns an empty string, and values already short enough are
			' returned as they are.
			If maxLength < 0 Then Throw New ArgumentOutOfRangeException("maxLength")
			If value.Length <= maxLength Then
				Return value
			Else
				Return value.Substring(0, maxLength)
			End If
		End Function

		Public Function RemovePrefixIfPresent(ByVal text As String, _
		  ByVal prefixToRemove As String, _
			ByVal ignoreCase As Boolean) As String
			If text Is Nothing Then Throw New ArgumentNullException(NameOf(text))
			If String.IsNullOrEmpty(prefixToRemove) Then _
				Throw New ArgumentNullException(NameOf(prefixToRemove))
			' The prefix is compared under the current culture, case-insensitively when ignoreCase
			' is True.
			If text.StartsWith(prefixToRemove, _
			  ignoreCase, System.Globalization.CultureInfo.CurrentCulture) Then
				Return text.Substring(prefixToRemove.Length)
			Else
				Return text
			End If
		End Function

		<System.Runtime.CompilerServices.Extension()> _
		Public Function ExtractPureEMailAddress(ByVal text As String) As String
			If text Is Nothing Then Throw New ArgumentNullException( _
			  NameOf(text))
			Dim result As String = _
				text.Trim.Replace("+", "%2b")
			result = RemovePrefixIfPresent(HttpUtility.UrlDecode(result).Trim, "mailto:", True)
			' For a display-name form that ends in an address in angle brackets, only the text
			' between the last "<" and the closing ">" is kept.
			If result Like "*<?*>" Then
				Dim index As Integer = result.LastIndexOf("<"c)
				result = result.Substring(index + 1, result.Length - index - 2)
			End If
			' Spelled-out "at", "bei", "dot", "punkt" and "bindestrich" markers, in brackets or
			' between spaces, become "@", "." and "-". Anything from the first "?" on, such as a
			' mailto query, is dropped.
			result = result.Replace("(at)", "@").Replace("(At)", "@").Replace("(aT)", "@").Replace("(AT)", "@").Replace("(ät)", "@").Replace("(Ät)", "@").Replace( _
				"(äT)", "@").Replace("(ÄT)", "@").Replace("(bei)", "@").Replace("(Bei)", "@").Replace("(BEI)", "@").Replace("[at]", "@").Replace("[At]", "@").Replace( _
				"[aT]", "@").Replace("[AT]", "@").Replace("[ät]", "@").Replace("[Ät]", "@").Replace("[äT]", "@").Replace("[ÄT]", "@").Replace("[bei]", "@").Replace("[Bei]", _
				"@").Replace("[BEI]", "@").Replace(" at ", "@").Replace(" aT ", "@").Replace(" At ", "@").Replace(" AT ", "@").Replace(" ät ", "@").Replace(" äT ", _
			  "@").Replace(" Ät ", "@").Replace(" ÄT ", "@").Replace(" bei ", "@").Replace(" Bei ", "@").Replace(" BEI ", "@").Replace(" @ ", "@").Replace(" (punkt) ", _
			  ".").Replace("(punkt)", ".").Replace(" [punkt] ", ".").Replace("[punkt]", ".").Replace(" (dot) ", ".").Replace("(dot)", ".").Replace(" [dot] ", ".").Replace( _
			  "[dot]", ".").Replace(" (bindestrich) ", "-").Replace("(bindestrich)", "-").Split("?"c)(0).Trim
			' A value starting with an apostrophe is reduced to the text up to the next
			' apostrophe.
			If result.StartsWith("'") Then result = result.Split("'"c)(1).Trim
			Return result
		End Function

	End Module

End Namespace
