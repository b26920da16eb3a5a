' Pads a string field's value up to the field's MaxLength with a fill character, on the left or
' the right. The padded result is written into args.NewValue rather than directly into the row.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace FieldBasedBusinessRuleTypes

  Public Class FillUpStringField
    Inherits FieldBasedBusinessRuleBase

    Public Sub New(field As StringField, fillChar As Char)
      MyBase.New(field)
      myFillChar = fillChar
    End Sub

    Public Sub New(field As StringField, fillChar As Char, fillLeftSide As Boolean, processEmptyValues As Boolean)
      MyBase.New(field)
      myFillChar = fillChar
      Me.FillLeftSide = fillLeftSide
      Me.ProcessEmptyValues = processEmptyValues
    End Sub

    Private myFillChar As Char

    Public Property FillChar As Char
      Get
        Return myFillChar
      End Get
      Set(value As Char)
        myFillChar = value
      End Set
    End Property

    Public Property FillLeftSide As Boolean

    Public Property ProcessEmptyValues As Boolean = True

    Public Overrides Sub Action(args As ActionArgs)
      Dim tmp As Object = Me(args.Row, WatchedField)
      ' With ProcessEmptyValues off, a DBNull value is left alone; with it on (the default),
      ' DBNull is treated as an empty string and becomes a full run of fill characters.
      If ProcessEmptyValues OrElse Not Convert.IsDBNull(tmp) Then
        Dim currentValue As String
        If Convert.IsDBNull(tmp) Then
          currentValue = String.Empty
        Else
          currentValue = DirectCast(tmp, String)
        End If

        ' For example, with MaxLength 5, fill '0' and left side, "42" gives "00042"; a value
        ' already at MaxLength or longer passes through unchanged.
        If currentValue.Length < DirectCast(WatchedField, StringField).MaxLength Then
          Dim fillStr As String = New String(myFillChar, DirectCast(WatchedField, StringField).MaxLength - currentValue.Length)
          If FillLeftSide Then
            args.NewValue = fillStr & currentValue
          Else
            args.NewValue = currentValue & fillStr
          End If
        Else
          args.NewValue = currentValue
        End If
      End If

    End Sub

  End Class

End Namespace
