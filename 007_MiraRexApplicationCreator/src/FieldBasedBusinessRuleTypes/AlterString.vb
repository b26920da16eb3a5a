' Normalizes the text of a watched string field when a rule fires. The base class reads the row's
' current value and passes it to a transformation that each subclass supplies. It writes the
' result back only if it differs from the original. The subclasses trim the text, replace
' substrings, remove a leading string, extract a bare e-mail address, or unify street
' abbreviations, and each hands its watched field straight to the base constructor.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.Utilities.AddressHandling
Imports MiraRex.Utilities.StringHandling

Namespace FieldBasedBusinessRuleTypes

  Public MustInherit Class AlterStringBase
    Inherits FieldBasedBusinessRuleBase

#Region " Abstract member for deriving classes "

    ''' <summary>
    ''' Receives the cell value as produced by ToString and returns the value to store; returning an
    ''' equal string leaves the row untouched.
    ''' </summary>
    Protected MustOverride Function ProcessString(ByVal currentValue As String) As String

#End Region

    Protected Sub New(ByVal watchedField As StringField)
      MyBase.New(watchedField)
    End Sub


#Region " Hauptlogik der Aktion "

    Public Overrides Sub Action(ByVal args As FieldBasedBusinessRuleBase.ActionArgs)
      ' A DBNull cell yields an empty string through ToString, so subclasses see an empty string
      ' rather than DBNull for an empty field.
      Dim originalValue As String = args.Row(WatchedField.Name).ToString()
      Dim processedValue As String = ProcessString(originalValue)

      ' Comparing first means an unchanged value is never assigned back through the indexer, so
      ' for example an already trimmed "abc" causes no write.
      If Not Field.AreValuesEqual(originalValue, processedValue) Then Me(args.Row, WatchedField) = processedValue
    End Sub

#End Region

  End Class


  Public Class TrimText
    Inherits AlterStringBase

    Public Sub New(ByVal watchedField As StringField)
      MyBase.New(watchedField)
    End Sub

#Region " Stringverarbeitung "

    Protected Overrides Function ProcessString(ByVal currentValue As String) As String

      ' Guards against Nothing; otherwise leading and trailing white space is removed, so "  Main
      ' St " becomes "Main St".
      If Not currentValue Is Nothing Then currentValue = currentValue.Trim()
      Return currentValue

    End Function

#End Region

  End Class


  Public Class ReplaceSubstrings
    Inherits AlterStringBase

    Public Sub New(field As StringField, searchStrings As String(), replaceString As String, ignoreCaseOnSearch As Boolean, keepCaseOnReplace As Boolean, lastOccurrenceOnly As Boolean)
      MyBase.New(field)

      _SubstringReplacer = New SubstringReplacer(searchStrings, replaceString, ignoreCaseOnSearch, keepCaseOnReplace, lastOccurrenceOnly)

    End Sub

    Public ReadOnly Property SubstringReplacer As SubstringReplacer

#Region " Stringverarbeitung "

    Protected Overrides Function ProcessString(ByVal currentValue As String) As String

      Return SubstringReplacer.ProcessString(currentValue)

    End Function

#End Region

  End Class


  Public Class RemoveLeadingString
    Inherits AlterStringBase

    Public Sub New(ByVal watchedField As StringField, ByVal stringToRemove As String, ByVal ignoreCase As Boolean)
      MyBase.New(watchedField)

      ' An empty string is rejected just like Nothing, and both raise ArgumentNullException.
      If String.IsNullOrEmpty(stringToRemove) Then Throw New ArgumentNullException("stringToRemove")

      _StringToRemove = stringToRemove
      _IgnoreCase = ignoreCase
    End Sub

    Public ReadOnly Property StringToRemove As String

    Public ReadOnly Property IgnoreCase As Boolean

#Region " Stringverarbeitung "

    Protected Overrides Function ProcessString(ByVal currentValue As String) As String

      ' The prefix is removed only when the value starts with it, with case sensitivity controlled
      ' by IgnoreCase.
      Return StringExtensions.RemovePrefixIfPresent(currentValue, _StringToRemove, _IgnoreCase)
    End Function

#End Region

  End Class


  Public Class PostProcessEMailField
    Inherits AlterStringBase


    Public Sub New(ByVal watchedField As FieldTypes.EmailField)
      MyBase.New(watchedField)
    End Sub

    Protected Overrides Function ProcessString(ByVal currentValue As String) As String

      Return currentValue.ExtractPureEMailAddress()
    End Function

  End Class


  Public Class ReplaceGermanStreetAbbreviations
    Inherits AlterStringBase

    Public Sub New(field As StringField)
      MyBase.New(field)
    End Sub

    Protected Overrides Function ProcessString(currentValue As String) As String
      Return currentValue.UnifyGermanStreetAbbreviations()
    End Function


  End Class

End Namespace
