' Binds a TextBoxExtended to a string database value: empty text reads as DBNull, and assigning
' Nothing or DBNull clears the text. Every TextChanged raises ContentChanged and
' DatabaseValueChanged. Leaving the box reformats the text through the Field's format string, and
' NoEdit maps onto ReadOnly. The typed text boxes derive from it and override DatabaseValue, Field
' and NoEdit. It also offers an optional tooltip that is created on first use and disposed with
' the control.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator
Imports MiraRex.WinForms.Controls

Namespace DataControls

''' <summary>
''' Trägt den Inhalt in das DatabaseValue-Feld ein.
''' </summary>
Public Class DataTextBox
  Inherits TextBoxExtended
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

  Private Function NullString(value As Object) As String
    If value Is Nothing OrElse Convert.IsDBNull(value) Then Return String.Empty
    ' Only strings pass DirectCast; subclasses turn typed values into text before calling the
    ' setter.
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
      ' Nothing, DBNull and the empty string all compare equal to an empty box, so they leave it
      ' untouched.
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
      ' Comparing first avoids a TextChanged, and with it both change events, when the text is
      ' already formatted.
      Dim Neu As String = myField.FormatValue(Text)
      If Neu <> Text Then Text = Neu
    End If
    MyBase.OnLeave(e)
  End Sub

  Public Overridable Property NoEdit As Boolean Implements IDataControl.NoEdit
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

  Private myTooltip As ToolTip
  Public Property TooltipText As String
    Get
      If myTooltip IsNot Nothing Then
        Return myTooltip.GetToolTip(CType(Me, Control))
      Else
        Return String.Empty
      End If
    End Get
    Set(Value As String)
      ' No ToolTip is created just to clear a text; the first non-empty text creates it, and later
      ' empty texts only blank it.
      If myTooltip IsNot Nothing OrElse Not String.IsNullOrEmpty(Value) Then
        If myTooltip Is Nothing Then myTooltip = New ToolTip
        If String.IsNullOrEmpty(Value) Then
          myTooltip.SetToolTip(CType(Me, Control), String.Empty)
        Else
          myTooltip.SetToolTip(CType(Me, Control), Value)
        End If
      End If
    End Set
  End Property

  Protected Overrides Sub Dispose(disposing As Boolean)
    If disposing Then
      ' The tooltip is created by this control, so it is disposed here and the reference dropped.
      If myTooltip IsNot Nothing Then
        myTooltip.Dispose()
        myTooltip = Nothing
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub
End Class
End Namespace
