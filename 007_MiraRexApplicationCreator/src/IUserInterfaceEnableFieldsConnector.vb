''' <summary>
''' Lets business logic enable fields, set the focus and select text in the user interface.
''' </summary>
Public Interface IUserInterfaceEnableFieldsConnector

  ''' <summary>
  ''' Each On method takes the same argument type as the matching event declared below.
  ''' </summary>
  Sub OnEnableFields(ByVal e As EnableFieldsEventArgs)

  Sub OnSetFieldFocus(ByVal e As SetFieldFocusEventArgs)

  Sub OnSelectFieldText(ByVal e As SelectFieldTextEventArgs)

  Event EnableFields As EventHandler(Of EnableFieldsEventArgs)

  Event SetFieldFocus As EventHandler(Of SetFieldFocusEventArgs)

  Event SelectFieldText As EventHandler(Of SelectFieldTextEventArgs)

  Class EnableFieldsEventArgs
    Inherits EventArgs

    Public Sub New(ByVal field As Field, ByVal enable As Boolean)
      ' A missing field is rejected here, so handlers can rely on Field never being Nothing.
      If field Is Nothing Then Throw New ArgumentNullException("field")
      _Field = field
      _Enable = enable
    End Sub

    ''' <summary>
    ''' A read-only auto-property; the constructor writes its backing field _Field directly.
    ''' </summary>
    Public ReadOnly Property Field As Field

    Public ReadOnly Property Enable As Boolean

  End Class

  Class SetFieldFocusEventArgs
    Inherits EventArgs

    Public Sub New(ByVal field As Field)
      If field Is Nothing Then Throw New ArgumentNullException("field")
      _Field = field
    End Sub

    Public ReadOnly Property Field As Field

  End Class

  Class SelectFieldTextEventArgs
    Inherits EventArgs

    Public Sub New(ByVal field As Field, ByVal start As Integer, ByVal length As Integer)
      If field Is Nothing Then Throw New ArgumentNullException("field")
      ' Both checks allow zero, so start 0 with length 0 is valid. Nothing here compares the range
      ' against the length of the field's text.
      If start < 0 Then Throw New ArgumentOutOfRangeException("start")
      If length < 0 Then Throw New ArgumentOutOfRangeException("length")
      _Field = field
      _Start = start
      _Length = length
    End Sub

    Public ReadOnly Property Field As Field

    Public ReadOnly Property Start As Integer

    Public ReadOnly Property Length As Integer

  End Class

End Interface
