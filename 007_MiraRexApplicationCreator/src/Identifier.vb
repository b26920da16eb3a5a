' Holds a name limited to ASCII letters and digits that begins with an upper-case letter. The Name
' setter, which the constructor also uses, throws for anything IsValid refuses.
Option Explicit On 
Option Strict On


Public Class Identifier
  Public Shared Function IsValid(ByVal identifier As String) As Boolean
    If identifier Is Nothing OrElse identifier.Length = 0 Then Return False

    For index As Integer = 0 To identifier.Length - 1
      Dim c As Char = identifier(index)
      ' The first character must be A-Z; later ones may be A-Z, a-z or 0-9. For example, Order2
      ' passes, order fails at index 0, and Or_der fails at the underscore.
      If (c < "A"c Or c > "Z"c) And (index = 0 Or (c < "a"c Or c > "z"c) And (c < "0"c Or c > "9"c)) Then Return False
    Next
    Return True
  End Function

  Private myName As String
  Public Sub New(ByVal name As String)
    Me.Name = name
  End Sub
  Public Property Name() As String
    Get
      Return myName
    End Get
    Set(ByVal value As String)
      If IsValid(value) Then
        myName = value
      Else
        Throw New ArgumentException("Name can only consist of A-Z, a-z, 0-9 and must begin with an upper case letter.", "Name")
      End If
    End Set
  End Property
  Public ReadOnly Property Length() As Integer
    Get
      Return myName.Length
    End Get
  End Property

  Public Overrides Function ToString() As String
    Return myName
  End Function
End Class
