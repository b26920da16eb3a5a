Imports System.Collections.Generic

''' <summary>
''' Counts differences between two strings: by position when the lengths are equal, otherwise by
''' comparing character histograms. Two strings are similar when the count is below
''' MinimumDifferences.
''' </summary>
Public Class HistogramStringSimilarityChecker
    Implements IStringSimilarityChecker

    ''' <summary>
    ''' A value of zero makes AreSimilar always return False, because a difference count is never
    ''' negative.
    ''' </summary>
    Public Sub New(ByVal minimumDifferences As Integer)
        If minimumDifferences < 0 Then Throw New ArgumentOutOfRangeException("minimumDifferences", "minimumDifferences must not be negative.")
        myMinimumDifferences = minimumDifferences
    End Sub

    ''' <summary>
    ''' Only called with strings of equal length, so s2 has an index for every position of s1.
    ''' Example: "abc" and "abd" give 1.
    ''' </summary>
    Private Shared Function DifferentPositions(ByVal s1 As String, ByVal s2 As String) As Integer
        ' Both strings are of equal length. Iterate through all positions and compare characters
        Dim Result As Integer
        For Position = 0 To s1.Length - 1
            If s1(Position) <> s2(Position) Then Result += 1
        Next Position
        Return Result
    End Function

    ''' <summary>
    ''' Adds to the counts already in histogram, so calling it twice with one dictionary merges two
    ''' strings.
    ''' </summary>
    Private Shared Sub ParseCharacters(ByVal s As String, ByVal histogram As Dictionary(Of Char, Integer))
        ' Iterate through all positions in s and find all characters
        For Position = 0 To s.Length - 1
            Dim c As Char = s(Position)
            If histogram.ContainsKey(c) Then
                histogram(c) += 1
            Else
                histogram.Add(c, 1)
            End If
        Next Position
    End Sub

    ''' <summary>Determines the "distance" of the character histograms of two strings.</summary>
    Private Shared Function DifferentHistograms(ByVal s1 As String, ByVal s2 As String) As Integer
        ' Only the keys of the combined histogram are used, as the union of characters. Its counts
        ' are never read.
        Dim Histogram As New Dictionary(Of Char, Integer)
        Dim Histogram1 As New Dictionary(Of Char, Integer)
        Dim Histogram2 As New Dictionary(Of Char, Integer)

        ' Create a combined histogram of all characters in both strings
        ParseCharacters(s1, Histogram)
        ParseCharacters(s1, Histogram1)
        ParseCharacters(s2, Histogram)
        ParseCharacters(s2, Histogram2)

        ' For each character in the combined histogram, add the absolute difference of both specific counts to the result
        Dim Result As Integer
        ' Example: "ab" and "abcc" give a 0, b 0 and c 2, so 2. Order is ignored, so "ab" and
        ' "bca" give 1.
        For Each c As Char In Histogram.Keys
            Dim n1, n2 As Integer
            If Histogram1.ContainsKey(c) Then n1 = Histogram1(c) Else n1 = 0
            If Histogram2.ContainsKey(c) Then n2 = Histogram2(c) Else n2 = 0
            Result += Math.Abs(n1 - n2)
        Next c

        Return Result
    End Function


    Public Property MinimumDifferences() As Integer Implements IStringSimilarityChecker.MinimumDifferences
        Get
            Return myMinimumDifferences
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then Throw New ArgumentOutOfRangeException("MinimumDifferences", "MinimumDifferences must not be negative.")
            myMinimumDifferences = value
        End Set
    End Property
    Private myMinimumDifferences As Integer


    ''' <summary>
    ''' Equal lengths are compared by position, so "ab" and "ba" give 2. Different lengths ignore
    ''' order. Two empty strings give 0.
    ''' </summary>
    Public Shared Function CountDifferences(ByVal text1 As String, ByVal text2 As String) As Integer
        If text1 Is Nothing Then Throw New ArgumentNullException("text1")
        If text2 Is Nothing Then Throw New ArgumentNullException("text2")

        If text1.Length = text2.Length Then
            Return DifferentPositions(text1, text2)
        Else
            Return DifferentHistograms(text1, text2)
        End If
    End Function

    ''' <summary>Returns True if both strings differ in less than MinimumDifferences positions.</summary>
    Public Function AreSimilar(ByVal text1 As String, ByVal text2 As String) As Boolean Implements IStringSimilarityChecker.AreSimilar
        ' Strict comparison: a count equal to MinimumDifferences counts as not similar.
        Return CountDifferences(text1, text2) < MinimumDifferences
    End Function
End Class
