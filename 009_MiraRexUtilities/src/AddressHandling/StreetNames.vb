Imports System.Runtime.CompilerServices

Namespace AddressHandling

  ''' <summary>Street names in German addresses.</summary>
  Public Module StreetNames

    ''' <summary>
    ''' Each entry is "search=replacement", applied in this order: the "Str"/"str" forms become
    ''' "straße" before the last two entries capitalise it after a hyphen or space (the same rules as
    ''' the update action UnifyGermanStreetAbbreviations applies to stored rows).
    ''' </summary>
    Private ReadOnly myReplacements As String() = _
        New String() {" Str.= Straße", " Str = Straße ", "-Str.=-Straße", "-Str =-Straße ", "str.=straße", "str =straße ", "strasse=straße", "-straße=-Straße", " straße= Straße"}

    ''' <summary>The street name with its abbreviations replaced by the generally used spelling.</summary>
    <Extension()> _
    Public Function UnifyGermanStreetAbbreviations(ByVal street As String) As String
      If street Is Nothing Then Return Nothing
      For Each replacement As String In myReplacements
        Dim parts As String() = replacement.Split("="c)
        street = street.Replace(parts(0), parts(1))
      Next
      Return street
    End Function

  End Module

End Namespace
