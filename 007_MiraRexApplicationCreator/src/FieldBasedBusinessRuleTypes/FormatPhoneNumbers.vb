' Reformats a phone number as it is entered. Blanks are removed, the text is split into runs of
' digits and runs of other characters, and long digit runs are broken into blocks of GroupLength
' separated by blanks. Group holds one run and formats it. Action builds the groups from
' args.NewValue, joins their formatted texts and replaces args.NewValue, so the rule changes the
' incoming value instead of writing to the row.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace FieldBasedBusinessRuleTypes
Partial Public Class FormatPhoneNumbers
    Inherits FieldBasedBusinessRuleBase

    ''' <summary>
    ''' Accumulates one run of characters that are either all digits or all non-digits.
    ''' </summary>
    Private Class Group
        Public Sub Append(ByVal ch As Char)
            myBuilder.Append(ch)
        End Sub

        Public ReadOnly Property IsDigitGroup() As Boolean
            Get
                Return myBuilder.Length >= 0 AndAlso Char.IsDigit(myBuilder.Chars(0))
            End Get
        End Property

        Private myBuilder As New Text.StringBuilder

        ''' <summary>
        ''' Non-digit runs, and digit runs shorter than minimalLengthToGroup, come back unchanged.
        ''' Blocks are counted from the right, so any short block comes first. "1234567" with
        ''' groupLength 3 starts with 7 Mod 3 = 1 and yields "1 234 567"; "123456" starts at 0 and
        ''' yields "123 456".
        ''' </summary>
        Public Function GetFormattedText(ByVal minimalLengthToGroup As Integer, ByVal groupLength As Integer) As String
            If Not Me.IsDigitGroup OrElse myBuilder.Length < minimalLengthToGroup Then
                Return myBuilder.ToString()
            Else
                Dim result As New Text.StringBuilder
                Dim charsRemainingTillNextBlank As Integer = myBuilder.Length Mod groupLength

                For i As Integer = 0 To myBuilder.Length - 1
                    If charsRemainingTillNextBlank = 0 Then
                        ' No blank is written before the very first character, which matters when
                        ' the length divides evenly and the counter starts at 0.
                        If result.Length > 0 Then result.Append(" "c)
                        charsRemainingTillNextBlank = groupLength - 1
                    Else
                        charsRemainingTillNextBlank -= 1
                    End If
                    result.Append(myBuilder.Chars(i))
                Next

                Return result.ToString
            End If
        End Function
    End Class

    Public Sub New(ByVal field As StringField, ByVal minimalLengthToGroup As Integer, ByVal groupLength As Integer, ByVal surroundNonDigitsWithBlanks As Boolean)
        MyBase.New(field)
        If minimalLengthToGroup < 0 Then Throw New ArgumentOutOfRangeException("minimalLengthToGroup", "minimalLengthToGroup must not be negative.")
        If groupLength < 1 Then Throw New ArgumentOutOfRangeException("groupLength", "groupLength must be greater than 0.")
        Me._Field = field
        Me._MinimalLengthToGroup = minimalLengthToGroup
        Me._GroupLength = groupLength
        Me._SurroundNonDigitsWithBlanks = surroundNonDigitsWithBlanks
    End Sub

    Public Overrides Sub Action(ByVal args As FieldBasedBusinessRuleBase.ActionArgs)

        If Not Convert.IsDBNull(args.NewValue) Then
            Dim groups As New System.Collections.Generic.List(Of Group)
            Dim value As String = CStr(args.NewValue)
            Dim currentGroup As Group = Nothing
            For i As Integer = 0 To value.Length - 1
                Dim ch As Char = value.Chars(i)
                ' Blanks are dropped and do not separate groups: "030 1234" becomes the single
                ' digit run "0301234", so the original spacing is replaced by the block layout.
                If ch <> " "c Then
                    If currentGroup Is Nothing OrElse currentGroup.IsDigitGroup <> Char.IsDigit(ch) Then
                        currentGroup = New Group
                        groups.Add(currentGroup)
                    End If
                    currentGroup.Append(ch)
                End If
            Next
            Dim result As New Text.StringBuilder
            For Each g As Group In groups
                ' With the flag set, a blank goes between every pair of adjacent groups, so "+49"
                ' becomes "+ 49"; without it the groups are joined directly.
                If Me.SurroundNonDigitsWithBlanks AndAlso result.Length > 0 Then result.Append(" "c)
                result.Append(g.GetFormattedText(Me.MinimalLengthToGroup, Me.GroupLength))
            Next
            ' Input made only of blanks yields an empty result, which is stored as null.
            If result.Length = 0 Then
                args.NewValue = DBNull.Value
            ElseIf result.Length > Me.Field.MaxLength Then
                args.NewValue = value.Replace(" ", String.Empty)
            Else
                args.NewValue = result.ToString
            End If
        End If

    End Sub

    Private _Field As StringField
    Public ReadOnly Property Field() As StringField
        Get
            Return _Field
        End Get
    End Property

    Private _MinimalLengthToGroup As Integer
    Public ReadOnly Property MinimalLengthToGroup() As Integer
        Get
            Return _MinimalLengthToGroup
        End Get
    End Property

    Private _GroupLength As Integer
    Public ReadOnly Property GroupLength() As Integer
        Get
            Return _GroupLength
        End Get
    End Property

    Private _SurroundNonDigitsWithBlanks As Boolean
    Public ReadOnly Property SurroundNonDigitsWithBlanks() As Boolean
        Get
            Return _SurroundNonDigitsWithBlanks
        End Get
    End Property

End Class
End Namespace
