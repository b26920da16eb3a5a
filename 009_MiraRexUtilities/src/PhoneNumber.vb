Imports System.Text.RegularExpressions

''' <summary>
''' A phone number as a user typed it, split into the blocks of digits the user separated,
''' with an international prefix ("+" or "00") recognized and a trunk prefix "(0)" dropped.
''' Example: "0049 (0)89/1234-56" gives FormattedNumber "+49 89 1234 56" and DialableNumber
''' "+4989123456". Text with other characters than digits, blanks and + ( ) / - . is no
''' phone number: it stays as it is and is not dialable.
''' </summary>
Public Class PhoneNumber

    ''' <summary>
    ''' How a phone number is dialled.
    ''' </summary>
    Public Enum PhoneNumberDialStrategy
        ''' <summary>Through the Windows telephony API (assisted telephony).</summary>
        Tapi
        ''' <summary>By starting a link like tel:+49123456789.</summary>
        TelLink
    End Enum

    Private Declare Unicode Function tapiRequestMakeCall Lib "tapi32.dll" Alias "tapiRequestMakeCallW" ( _
        ByVal destAddress As String, ByVal appName As String, _
        ByVal calledParty As String, ByVal comment As String) As Integer

    Private myText As String
    Private myIsInternational As Boolean
    Private myBlocks As New List(Of String)

    Private Sub New(ByVal text As String)
        myText = text
    End Sub

    Public Shared Function Parse(ByVal text As String) As PhoneNumber
        If text Is Nothing Then Throw New ArgumentNullException("text")
        Dim result As New PhoneNumber(text)
        Dim rest As String = text.Trim()
        If Not Regex.IsMatch(rest, "^[0-9 +()/\-.]*$") Then Return result
        rest = rest.Replace("(0)", " ")
        If rest.StartsWith("+", StringComparison.Ordinal) Then
            result.myIsInternational = True
            rest = rest.Substring(1)
        ElseIf rest.StartsWith("00", StringComparison.Ordinal) Then
            result.myIsInternational = True
            rest = rest.Substring(2)
        End If
        For Each block As Match In Regex.Matches(rest, "[0-9]+")
            result.myBlocks.Add(block.Value)
        Next
        Return result
    End Function

    ''' <summary>
    ''' The blocks of digits joined by single blanks, "+" before an international number; the
    ''' text as given where it holds no phone number.
    ''' </summary>
    Public ReadOnly Property FormattedNumber() As String
        Get
            If myBlocks.Count = 0 Then Return myText
            Return LogicFunctions.IIf(myIsInternational, "+", String.Empty) & String.Join(" ", myBlocks)
        End Get
    End Property

    ''' <summary>
    ''' The digits only, "+" before an international number; empty where there is nothing to dial.
    ''' </summary>
    Public ReadOnly Property DialableNumber() As String
        Get
            If myBlocks.Count = 0 Then Return String.Empty
            Return LogicFunctions.IIf(myIsInternational, "+", String.Empty) & String.Join(String.Empty, myBlocks)
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return FormattedNumber
    End Function

    ''' <summary>
    ''' Dials the number the way strategy says.
    ''' </summary>
    Public Sub MakeCall(ByVal applicationName As String, ByVal calledParty As String, _
                        ByVal comment As String, ByVal strategy As PhoneNumberDialStrategy)
        If DialableNumber.Length = 0 Then Throw New InvalidOperationException("The phone number has no digits to dial.")
        Select Case strategy
            Case PhoneNumberDialStrategy.TelLink
                Process.Start("tel:" & DialableNumber)
            Case Else
                Dim result As Integer = tapiRequestMakeCall(DialableNumber, applicationName, calledParty, comment)
                If result <> 0 Then Throw New InvalidOperationException( _
                    String.Format("TAPI could not dial {0} (error {1}).", DialableNumber, result))
        End Select
    End Sub

End Class
