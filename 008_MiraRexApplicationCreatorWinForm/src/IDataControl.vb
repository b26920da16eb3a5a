Namespace Global.MiraRex.WinForms.Controls

  ''' <summary>
  ''' A control that shows and edits the value of one field: the value as it is stored in the
  ''' database, and whether it may be edited. Implemented by the data controls that the control
  ''' creators make for fields.
  ''' </summary>
  Public Interface IDataControl

    Property Field() As MiraRex.ApplicationCreator.Field

    ''' <summary>The value in its database form; DBNull when empty.</summary>
    Property DatabaseValue() As Object

    Property NoEdit() As Boolean

    ''' <summary>Raised when the user changes the shown content.</summary>
    Event ContentChanged As EventHandler

    Event DatabaseValueChanged As EventHandler

    Event NoEditChanged As EventHandler

  End Interface

End Namespace
