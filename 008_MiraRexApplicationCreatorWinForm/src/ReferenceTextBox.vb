' A WinForms editor for a reference field that shows the referenced row as text and maps keyboard
' shortcuts in the inner text box to the base class's search, browse and clear actions. Setting
' DBValue reloads the display only when the referenced Guid actually changes. ReloadReferenceData
' then resolves the text through ReferenceDataCache. It falls back to the field's null text for an
' empty key, or to a placeholder for rows missing from the cache.
Imports System
Imports System.Data

Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.WinForms.Controls

Public Class ReferenceTextBox
    Inherits ReferenceBoxBase

    Public Sub New()
        MyBase.New()

        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Set by KeyDown when a shortcut was consumed. KeyPress, which WinForms raises after KeyDown
    ''' for the same key, copies this flag so the character is not also typed into the text, such as
    ''' the '*' from numpad multiply or the Backspace character.
    ''' </summary>
    Dim keyDownWasHandled As Boolean
    Private Sub cText_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles CText.KeyDown
        keyDownWasHandled = False
        ' Numpad '*' and Ctrl+O search, Ctrl+E browses, and Delete or Backspace without modifiers
        ' clears. Each acts only while its button is enabled, so a disabled action leaves the key
        ' to the text box.
        If (e.KeyCode = Keys.Multiply And Me.cSearch.Enabled) Then
            keyDownWasHandled = True
            e.Handled = True
            Me.Search()
        ElseIf (e.Control And Not ((e.Alt Or e.Shift))) Then
            If (e.KeyCode = Keys.O And Me.cSearch.Enabled) Then
                keyDownWasHandled = True
                e.Handled = True
                Me.Search()
            ElseIf (e.KeyCode = Keys.E And Me.cBrowse.Enabled) Then
                keyDownWasHandled = True
                e.Handled = True
                Me.Browse()
            End If
        ElseIf ((e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back) And Not ((e.Alt Or e.Shift Or e.Control))) Then
            If (Me.cClear.Enabled) Then
                keyDownWasHandled = True
                e.Handled = True
                Me.Clear()
            End If
        End If
    End Sub

    Private Sub cText_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles CText.KeyPress
        e.Handled = keyDownWasHandled
    End Sub

    Private Sub ReferenceTextBox_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        ' Keeps the text box as tall as its panel so it fills the control after resizing.
        Me.CText.Height = Me.cPanel.Height
    End Sub

    ''' <summary>
    ''' Guid.Empty means no reference and shows the field's NullText. Otherwise the row comes from
    ''' the cache, and a cache miss shows the table's friendly name with the suffix ": neu".
    ''' </summary>
    Private Sub DisplayReferenceText(ByVal primaryKey As Guid)
        ' lookup reference data in cache
        If (primaryKey.Equals(Guid.Empty)) Then
            Me.CText.Text = CType(Me.Field, ReferenceField).NullText
        Else
            Dim referenceRow As DataRow = ReferenceDataCache.GetReferenceData(Me.MasterTable, primaryKey)
            If (referenceRow Is Nothing) Then
                Me.CText.Text = Me.MasterTable.FriendlyName & ": neu"
            Else
                Me.CText.Text = Me.MasterTable.RowDescriptionByReferenceView(referenceRow, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Normalises Nothing and DBNull to Guid.Empty so both compare equal to an empty key. Any other
    ''' value must be a boxed Guid, or the cast throws.
    ''' </summary>
    Private Function DBGuid(ByVal value As Object) As Guid
        If ((value Is Nothing) OrElse Convert.IsDBNull(value)) Then
            Return Guid.Empty
        Else
            Return CType(value, Guid)
        End If
    End Function

#Region " public interface "
    ''' <summary>Creates an instance of this class to edit the given field.</summary>
    Public Sub New(ByVal applicationCompleter As ApplicationCompleter, ByVal field As ReferenceField)
        MyBase.New(applicationCompleter, field)

        Me.InitializeComponent()
    End Sub

    ''' <inheritdoc />
    Public Overrides Property DBValue() As Object
        Get
            Return MyBase.DBValue
        End Get
        Set(ByVal value As Object)
            ' Because the Guids are normalised first, switching between Nothing and DBNull, or
            ' setting the same key again, neither stores the value nor reloads the text.
            If (Not DBGuid(MyBase.DBValue).Equals(DBGuid(value))) Then
                MyBase.DBValue = value
                ' always reload reference data, since the edit box doesn't contain the reference text
                Me.ReloadReferenceData()
            End If
        End Set
    End Property
#End Region

    Private myDbFactory As IDBFactory
    Public Property DBFactory() As IDBFactory
        Get
            Return Me.myDbFactory
        End Get
        Set
            ' Nothing is rejected here, but the getter still returns Nothing until a factory has
            ' been assigned.
            If (Value Is Nothing) Then
                Throw New ArgumentNullException("DBFactory")
            End If
            Me.myDbFactory = Value
        End Set
    End Property

    ''' <inheritdoc />
    Public Overrides Sub SelectFullContent()
        Me.CText.Focus()
        Me.CText.SelectAll()
    End Sub

    ''' <inheritdoc />
    Public Overrides Sub ReloadReferenceData()
        ' A missing value shows empty text when there is no field, or the field's formatting of
        ' DBNull otherwise. Any present key goes through the cache lookup.
        If (Me.DBValue Is Nothing OrElse Convert.IsDBNull(Me.DBValue)) Then
            If (Me.Field Is Nothing) Then
                Me.CText.Text = String.Empty
            Else
                Me.CText.Text = Me.Field.FormatValue(DBNull.Value)
            End If
        Else
            Me.DisplayReferenceText(Me.Value)
        End If
    End Sub
End Class
