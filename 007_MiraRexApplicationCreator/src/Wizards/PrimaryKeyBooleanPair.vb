Namespace Wizards

  ''' <summary>
  ''' A checkable entry that stands for one row: the row's description is the text, its primary
  ''' key the Id.
  ''' </summary>
  Public Class PrimaryKeyBooleanPair
    Inherits TaggedTextBooleanPair(Of Guid)

    Public Sub New(ByVal id As Guid, ByVal text As String)
      MyBase.New(id, text)
    End Sub

    Public ReadOnly Property Id() As Guid
      Get
        Return Tag
      End Get
    End Property

  End Class

End Namespace
