' Text box controls that map their text to database values through a Field. DataRestrictedTextBox
' applies the DataTextBox contract on top of a RestrictedTextBox: empty text reads as DBNull, and
' a changed text raises ContentChanged and DatabaseValueChanged. Leaving that box reformats its
' text with the field's format string. The other classes derive from DataTextBox and override
' DatabaseValue to convert between text and a typed value (number, tick count, coordinate,
' serialized request). They override Field to reject field types they cannot convert, storing the
' field through the base setter before the type check.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator
Imports MiraRex.WinForms.Controls

Namespace DataControls

''' <summary>
''' Trägt den Inhalt in das DatabaseValue-Feld ein.
''' </summary>
Public Class DataRestrictedTextBox
  Inherits RestrictedTextBox
  Implements IDataControl, IFullySelectableControl

  Public Event ContentChanged As EventHandler Implements IDataControl.ContentChanged
  Public Event DatabaseValueChanged As EventHandler Implements IDataControl.DatabaseValueChanged
  Public Event NoEditChanged As EventHandler Implements IDataControl.NoEditChanged

  Protected Sub OnContentChanged()
    RaiseEvent ContentChanged(Me, EventArgs.Empty)
  End Sub

  Protected Sub OnDatabaseValueChanged()
    RaiseEvent DatabaseValueChanged(Me, EventArgs.Empty)
  End Sub

  Protected Sub OnNoEditChanged()
    RaiseEvent NoEditChanged(Me, EventArgs.Empty)
  End Sub

  ''' <summary>
  ''' Nothing and DBNull become the empty string; any non-string value makes DirectCast throw
  ''' InvalidCastException.
  ''' </summary>
  Private Function NullString(value As Object) As String
    If value Is Nothing OrElse Convert.IsDBNull(value) Then Return String.Empty
    Return DirectCast(value, String)
  End Function

  Private Sub DataTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.TextChanged
    OnContentChanged()
    OnDatabaseValueChanged()
  End Sub

  Public Overridable Property DatabaseValue As Object Implements IDataControl.DatabaseValue
    Get
      If Text.Length = 0 Then
        Return DBNull.Value
      End If
      Return Text
    End Get
    Set(Value As Object)
      ' Nothing, DBNull and the empty string all compare equal to an empty box, so they cause no
      ' update.
      If Text <> NullString(Value) Then
        Text = NullString(Value)
        OnDatabaseValueChanged()
      End If
    End Set
  End Property

  Private myField As Field
  Public Overridable Property Field As Field Implements IDataControl.Field
    Get
      Return myField
    End Get
    Set(Value As Field)
      myField = Value
    End Set
  End Property

  Public Sub SelectFullContent() Implements IFullySelectableControl.SelectFullContent
    Me.SelectAll()
  End Sub

  Protected Overrides Sub OnLeave(e As EventArgs)
    If myField IsNot Nothing AndAlso myField.HasFormatString Then
      ' Comparing first keeps an already formatted text from firing TextChanged again.
      Dim Neu As String = myField.FormatValue(Text)
      If Neu <> Text Then Text = Neu
    End If
    MyBase.OnLeave(e)
  End Sub

  Public Property NoEdit As Boolean Implements IDataControl.NoEdit
    Get
      Return MyBase.ReadOnly
    End Get
    Set(Value As Boolean)
      If MyBase.ReadOnly <> Value Then
        MyBase.ReadOnly = Value
        OnNoEditChanged()
      End If
    End Set
  End Property
End Class

''' <summary>
''' Reads the text with the current culture as the type matching the field: Long for
''' LongIntegerField, Integer for IntegerField and EnumerationField, Decimal for DecimalField and
''' Double for FloatField.
''' </summary>
Public Class DataNumericTextBox
  Inherits DataTextBox

  Public Overrides Property DatabaseValue As Object
    Get
      If Text.Length = 0 Then
        Return DBNull.Value
      Else
        Try
          ' Text that fails to parse beeps and reads as DBNull instead of throwing; e.g.
          ' "3000000000" overflows Integer, and "12.5" in an IntegerField is rejected for its
          ' non-zero fraction while "12.0" reads as 12.
          If TypeOf Field Is LongIntegerField Then
            Return Long.Parse(Text, Globalization.NumberStyles.Number)
          ElseIf TypeOf Field Is IntegerField OrElse TypeOf Field Is EnumerationField Then
            Return Integer.Parse(Text, Globalization.NumberStyles.Number)
          ElseIf TypeOf Field Is DecimalField Then
            Return Decimal.Parse(Text, Globalization.NumberStyles.Currency)
          ElseIf TypeOf Field Is FloatField Then
            Return Double.Parse(Text, Globalization.NumberStyles.Float)
          Else
            ' This exception is not among those caught below, so it reaches the caller.
            Throw New NotSupportedException("DatabaseValue wird auf diesem Feldtyp nicht als numerisches Feld unterstützt.")
          End If
        Catch ex As FormatException
          Beep()
          Return DBNull.Value
        Catch ex As OverflowException
          Beep()
          Return DBNull.Value
        End Try
      End If
    End Get
    Set(value As Object)
      If value Is Nothing OrElse Convert.IsDBNull(value) Then
        MyBase.DatabaseValue = value
      Else
        ' The field renders the value as text, so the base setter receives a String.
        MyBase.DatabaseValue = Field.FormatValue(value)
      End If
    End Set
  End Property

  Public Overrides Property Field As Field
    Get
      Return MyBase.Field
    End Get
    Set(value As Field)
      MyBase.Field = value
      ' Nothing passes this check, leaving the box without a field.
      If value IsNot Nothing AndAlso Not (TypeOf value Is NumericField) Then
        Throw New ArgumentException("Field muss ein numerisches Feld enthalten.")
      End If
    End Set
  End Property
End Class

Public Class DataTimeSpanTickTextBox
  Inherits DataTextBox

  Public Overrides Property DatabaseValue As Object
    Get
      If Text.Length = 0 Then
        Return DBNull.Value
      Else
        ' Exceptions from TimeSpanTickField.Parse are not caught in this getter.
        Return TimeSpanTickField.Parse(Text)
      End If
    End Get
    Set(value As Object)
      If value Is Nothing OrElse Convert.IsDBNull(value) Then
        MyBase.DatabaseValue = DBNull.Value
      Else
        If Field Is Nothing Then
          ' Without a field the ticks are shown in TimeSpan's default form; e.g. 36000000000 ticks
          ' become "01:00:00".
          MyBase.DatabaseValue = TimeSpan.FromTicks(CType(value, Long)).ToString
        Else
          MyBase.DatabaseValue = Field.FormatValue(value)
        End If
      End If
    End Set
  End Property

  Public Overrides Property Field As Field
    Get
      Return MyBase.Field
    End Get
    Set(value As Field)
      MyBase.Field = value
      If value IsNot Nothing AndAlso Not (TypeOf value Is TimeSpanTickField) Then
        Throw New ArgumentException("Field muss ein TimeSpanTickField enthalten.")
      End If
    End Set
  End Property
End Class

Public Class DataGeographicalCoordinateTextBox
  Inherits DataTextBox

  Public Overrides Property DatabaseValue As Object
    Get
      Dim Value As Double
      ' Anything TryParse rejects comes back as DBNull rather than an error.
      If GeographicalCoordinateFieldBase.TryParse(Text, Value) Then Return Value
      Return DBNull.Value
    End Get
    Set(value As Object)
      If value Is Nothing OrElse Convert.IsDBNull(value) Then
        MyBase.DatabaseValue = DBNull.Value
        TooltipText = Nothing
      Else
        MyBase.DatabaseValue = Field.FormatValue(value)
        ' Set after the text, because the TextChanged handler below clears the tooltip; the
        ' degrees-minutes-seconds form thus lasts only until the text changes.
        TooltipText = GeographicalCoordinateFieldBase.FormatAsDegreesMinutesSeconds(CDbl(value))
      End If
    End Set
  End Property

  Public Overrides Property Field As Field
    Get
      Return MyBase.Field
    End Get
    Set(value As Field)
      MyBase.Field = value
      If value IsNot Nothing AndAlso Not (TypeOf value Is GeographicalCoordinateFieldBase) Then
        Throw New ArgumentException("Field must be a GeographicalCoordinateFieldBase.")
      End If
    End Set
  End Property

  Private Sub DataGeographicalCoordinateTextBox_TextChanged(sender As Object, e As EventArgs) Handles Me.TextChanged
    ' Any edit drops the tooltip, so it cannot show a coordinate other than the one in the box.
    TooltipText = Nothing
  End Sub
End Class

Public Class DataDataChangeRequestFieldTextBox
  Inherits DataTextBox

  Public Overrides Property DatabaseValue As Object
    Get
      Return MyBase.DatabaseValue
    End Get
    Set(value As Object)
      MyBase.DatabaseValue = value
      ' The base setter first shows the raw value as text. With a field and a non-empty value
      ' present, that text is then replaced by the description of the deserialized request, which
      ' needs Field to be a DataChangeRequestField.
      If Field IsNot Nothing AndAlso value IsNot Nothing AndAlso Not Convert.IsDBNull(value) AndAlso value.ToString.Length > 0 Then
        Text = CType(Field, DataChangeRequestField).Deserialize(value).GetDescription
      Else
        Text = String.Empty
      End If
    End Set
  End Property

  Public Overrides Property NoEdit As Boolean
    Get
      ' Always read-only; only True may be assigned.
      Return True
    End Get
    Set(value As Boolean)
      If value Then
        MyBase.NoEdit = True
      Else
        Throw New InvalidOperationException("The control for a DataChangeRequestField can only have NoEdit set to true.")
      End If
    End Set
  End Property
End Class

Public Class DataPercentTextBox
  Inherits DataNumericTextBox

  Public Overrides Property DatabaseValue As Object
    Get
      Return MyBase.DatabaseValue
    End Get
    Set(value As Object)
      MyBase.DatabaseValue = value
    End Set
  End Property

  Public Overrides Property Field As Field
    Get
      Return MyBase.Field
    End Get
    Set(value As Field)
      MyBase.Field = value
      ' Unlike the numeric base check, Nothing fails this test, so assigning Nothing throws.
      If Not (TypeOf value Is PercentField) Then
        Throw New ArgumentException("Field muss ein Prozentfeld enthalten.")
      End If
    End Set
  End Property
End Class
End Namespace
