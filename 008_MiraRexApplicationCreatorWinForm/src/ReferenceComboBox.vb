' Shows a reference as a drop-down list of the master table's rows, read from ReferenceDataCache
' and narrowed by the field's RowFilter when one exists, with each row's reference-view
' description as its text. Until the control has a handle and is visible, values written to it are
' kept in supposedValue instead of the combo. CheckVisibility is retried from Application.Idle,
' VisibleChanged, the selection handler and the value accessors; once the control is ready, it
' loads the list, selects that value and hands it to the base class with events suppressed. After
' that, DBValue keeps the combo selection and the base value in step, raises the change events and
' runs Validating and Validated. A selection made by the user flows back through
' SelectedIndexChanged into DBValue.
Imports MiraRex.ApplicationCreator.WinForms.Hints
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.Utilities.ComponentModel

Public Class ReferenceComboBox
    Inherits ReferenceBoxBase

#Region "Daten einrichten: Idle-Handler"
    Private Sub AddIdleHandler()
        ' Lets CheckVisibility run whenever the message loop goes idle, even if no handle or
        ' visibility event arrives later.
        AddHandler System.Windows.Forms.Application.Idle, AddressOf ApplicationIdleHandler
    End Sub
#End Region

#Region "Daten laden/aktualisieren"
    ''' <summary>
    ''' Key and Value are properties because the combo binds them by name through ValueMember and
    ''' DisplayMember; Value is read only through that binding.
    ''' </summary>
    Private Class DisplayEntry
        Private myKey As System.Guid
        Private myValue As String
        Public Sub New(ByVal [key] As System.Guid, ByVal value As String)
            myKey = [key]
            myValue = value
        End Sub
        Public ReadOnly Property [Key]() As System.Guid
            Get
                Return myKey
            End Get
        End Property
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", _
          "CA1811:AvoidUncalledPrivateCode")> _
        Public ReadOnly Property Value() As String
            Get
                Return myValue
            End Get
        End Property
    End Class
    Private Class DisplayEntryCollection
        Inherits List(Of DisplayEntry)
        Public Overloads Sub Add(ByVal [key] As System.Guid, ByVal value As String)
            MyBase.Add(New DisplayEntry([key], value))
        End Sub
    End Class
    Private displayData As DisplayEntryCollection = New DisplayEntryCollection()

    ''' <summary>
    ''' Builds a new list on each call and rebinds it; a row is kept only if the filter's key set
    ''' contains its first column, and without a RowFilter (a is Nothing) every row is kept.
    ''' </summary>
    Private Sub RefreshData()
        Dim f As ReferenceField = CType(Field, ReferenceField)
        ' Get the adequate data
        Dim a As HashSet(Of Guid)
        If Not f.RowFilter Is Nothing Then
            a = f.RowFilter.GetAdequateReferencedPrimaryKeys(New ReferenceFieldRowFilterArgs(Nothing, f))
        Else
            a = Nothing
        End If
        ' Fill combo box
        displayData = New DisplayEntryCollection()
        For Each r As DataRow In ReferenceDataCache.GetReferenceData(MasterTable).Rows
            ' Column 0 of each cached row is used as its Guid primary key, so a value of another
            ' type makes DirectCast throw.
            If a Is Nothing OrElse a.Contains(DirectCast(r(0), System.Guid)) Then _
                displayData.Add(DirectCast(r(0), System.Guid), _
                MasterTable.RowDescriptionByReferenceView(r, Nothing))
        Next
        cCombo.DataSource = displayData
        cCombo.ValueMember = "Key"
        cCombo.DisplayMember = "Value"
    End Sub

    Private isDataInfoRealized As Boolean
    ''' <summary>
    ''' Loads the list at most once; later reloads go through ReloadReferenceData.
    ''' </summary>
    Private Sub RealizeDataInfo()
        If Not isDataInfoRealized Then
            RefreshData()
            isDataInfoRealized = True
        End If
    End Sub
#End Region

#Region "Konvertierung Value -> Index"
    ''' <summary>
    ''' Linear search of the bound list; -1 marks a key that is not listed, which is also the
    ''' combo's index for no selection.
    ''' </summary>
    Private Function IndexByGuid(ByVal value As System.Guid) As Integer
        Dim i As Integer = 0
        For Each de As DisplayEntry In CType(cCombo.DataSource, DisplayEntryCollection)
            If value.Equals(de.Key) Then Return i
            i += 1
        Next
        Return -1
    End Function
    Private Function IndexByObject(ByVal value As Object) As Integer
        ' Nothing and DBNull map to -1, meaning no selection.
        If value Is Nothing OrElse Convert.IsDBNull(value) Then Return -1
        Return IndexByGuid(CType(value, System.Guid))
    End Function
#End Region

#Region "Sichtbarkeitsprüfung / mySupposedValue"
    Private supposedValue As System.Guid = System.Guid.Empty
    ''' <summary>
    ''' True until the first realization; while it is set, Value and DBValue read and write
    ''' supposedValue instead of the combo.
    ''' </summary>
    Private useSupposedValue As Boolean = True
    Private handleVisibleChanged As Boolean
    Private Sub CheckVisibility()
        ' This proceeds once, after the first handle creation, and only while visible. The Idle,
        ' VisibleChanged and property hooks just retry until then.
        If Not (handleVisibleChanged AndAlso Visible) Then Return
        ' Cleared before any work, so the SelectedIndexChanged raised by the assignment below
        ' re-enters CheckVisibility and returns at once.
        handleVisibleChanged = False
        ' Realisierung
        RealizeDataInfo()
        cCombo.SelectedIndex = IndexByGuid(supposedValue)
        ' Events stay suppressed while the base value is seeded, so this initial assignment raises
        ' no change events.
        SuppressEvents = True
        Value = supposedValue
        SuppressEvents = False
        useSupposedValue = False
    End Sub
    Private Sub ApplicationIdleHandler(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CheckVisibility()
    End Sub
    Private Sub ReferenceComboBox_HandleCreated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.HandleCreated
        ' Arms the check only while realization has not happened yet, so a handle created again
        ' later does not reset the selection.
        If useSupposedValue Then handleVisibleChanged = True
    End Sub
    Private Sub ReferenceComboBox_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        CheckVisibility()
    End Sub
#End Region

#Region "Selection changed"
    Private Sub cCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cCombo.SelectedIndexChanged
        CheckVisibility()
        ' Selection changes are not written back during realization or during DBValue's own
        ' updates, which keeps this handler and DBValue from calling each other in a loop.
        If useSupposedValue Or SuppressEvents Then Return
        ' No selection becomes DBNull; otherwise the key is read from whatever shape SelectedValue
        ' has, normally the Guid exposed by the Key member.
        If cCombo.SelectedIndex < 0 Then
            DBValue = DBNull.Value
        ElseIf TypeOf cCombo.SelectedValue Is DataRowView Then
            DBValue = DirectCast(DirectCast(cCombo.SelectedValue, DataRowView)(0), Guid)
        ElseIf TypeOf cCombo.SelectedValue Is DisplayEntry Then
            DBValue = DirectCast(cCombo.SelectedValue, DisplayEntry).Key
        Else
            DBValue = CType(cCombo.SelectedValue, Guid)
        End If
    End Sub
#End Region

#Region "Beide Schreibweisen zulassen für: Clear, Search, Browse"
    Private keyDownWasHandled As Boolean
    Private Sub cCombo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cCombo.KeyDown
        keyDownWasHandled = False
        ' Ctrl+O searches and Ctrl+E browses, each only when its button is enabled; Delete or
        ' Backspace without modifiers clears when the clear button is enabled.
        If e.Control And Not (e.Alt Or e.Shift) Then
            If e.KeyCode = Keys.O And cSearch.Enabled Then
                keyDownWasHandled = True
                e.Handled = True
                Search()
            ElseIf e.KeyCode = Keys.E And cBrowse.Enabled Then
                keyDownWasHandled = True
                e.Handled = True
                Browse()
            End If
        ElseIf (e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back) And Not (e.Alt Or e.Shift Or e.Control) Then
            If cClear.Enabled Then
                keyDownWasHandled = True
                e.Handled = True
                Clear()
            End If
        End If
    End Sub

    Private Sub cCombo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cCombo.KeyPress
        ' A key already acted on in KeyDown also swallows its KeyPress, so Backspace, for example,
        ' does not reach the combo as a character too.
        e.Handled = keyDownWasHandled
    End Sub
#End Region

#Region "Methode: Create"
    Public Sub New()
        InitializeComponent()
        AddIdleHandler()
    End Sub
    Public Sub New(ByVal applicationCompleter As ApplicationCompleter, ByVal field As ReferenceField)
        MyBase.New(applicationCompleter, field)
        InitializeComponent()
        AddIdleHandler()
    End Sub
#End Region

#Region "Property: Value: Überschreiben"
    Public Overrides Property Value() As System.Guid
        Get
            CheckVisibility()
            ' Before realization the getter returns supposedValue instead of the base value.
            If useSupposedValue Then Return supposedValue Else Return MyBase.Value
        End Get
        Set(ByVal Value As System.Guid)
            CheckVisibility()
            MyBase.Value = Value
        End Set
    End Property
#End Region

#Region "Methode: DatabaseValueChanged, Value ändern: Überschreiben"
    ''' <summary>
    ''' With refreshOnly set, a DBValue write adjusts the selection without raising events;
    ''' validatingOnly stops Validating from starting again when a handler writes DBValue while it
    ''' runs.
    ''' </summary>
    Private refreshOnly As Boolean
    Private validatingOnly As Boolean
    Public Overrides Property DBValue() As Object
        Get
            CheckVisibility()
            If useSupposedValue Then Return supposedValue Else Return MyBase.DBValue
        End Get
        Set(ByVal Value As Object)
            CheckVisibility()
            SuppressEvents = True
            ' The list is loaded here even before the control is visible, because IndexByObject
            ' scans the combo's data source.
            RealizeDataInfo()
            Dim newIndex As Integer = IndexByObject(Value)
            If useSupposedValue Then
                ' Before realization values are compared by list index, so a write is ignored when
                ' old and new map to the same index; for example, supposedValue Empty (-1) and an
                ' unlisted key (-1) leave supposedValue unchanged.
                If IndexByGuid(supposedValue) <> newIndex Then
                    If Value Is Nothing OrElse Convert.IsDBNull(Value) Then
                        supposedValue = System.Guid.Empty
                    Else
                        supposedValue = CType(Value, Guid)
                    End If
                    OnDatabaseValueChanged()
                End If
            Else
                Dim hasChanged As Boolean = False
                ' Index des ComboBox-Wertes anpassen
                If cCombo.SelectedIndex <> newIndex Then
                    ' When the combo's item count no longer matches its bound list, the list is
                    ' rebuilt before the new index is selected.
                    If cCombo.Items.Count <> CType(cCombo.DataSource, DisplayEntryCollection).Count _
                        Then RefreshData()
                    cCombo.SelectedIndex = newIndex
                    If cCombo.SelectedIndex <> newIndex Then cCombo.SelectedValue = CObj(newIndex)
                    hasChanged = True
                End If
                ' Index des Value-Wertes anpassen
                If (IndexByObject(MyBase.DBValue) <> newIndex And Not refreshOnly) _
                  Or (newIndex < 0 And Not Convert.IsDBNull(MyBase.DBValue)) Then
                    ' A key not in the list stores Guid.Empty, so DBValue then reads DBNull; the
                    ' second condition above clears the value this way even while refreshOnly is
                    ' set.
                    If newIndex < 0 Then
                        MyBase.DBValue = System.Guid.Empty
                    Else
                        MyBase.DBValue = Value
                    End If
                    hasChanged = True
                End If
                If hasChanged And Not refreshOnly Then
                    ' Events are turned back on just before being raised once for the whole
                    ' update, because the earlier SuppressEvents = True kept the base setter
                    ' silent.
                    SuppressEvents = False
                    RaiseChangeEvents()
                    If Not validatingOnly Then
                        validatingOnly = True
                        Dim e As New System.ComponentModel.CancelEventArgs
                        Me.OnValidating(e)
                        ' Validated is raised only when no Validating handler cancelled.
                        If Not e.Cancel Then Me.OnValidated(EventArgs.Empty)
                        validatingOnly = False
                    End If
                End If
            End If
            SuppressEvents = False
        End Set
    End Property
#End Region

#Region "Methode: ReloadReferenceData"
    Public Overrides Sub ReloadReferenceData()
        ' There is nothing to refresh before the list was first loaded.
        If Not isDataInfoRealized Then Return
        ' The saved value is reselected in the new list without events or validation; if its row
        ' is no longer listed, the base value is still cleared to Guid.Empty, silently.
        refreshOnly = True
        Dim value As Object = DBValue
        RefreshData()
        DBValue = value
        refreshOnly = False
    End Sub
#End Region

#Region "Mausrad nur scrollen, wenn es aufgeklappt ist"
    Private Sub cCombo_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cCombo.MouseWheel
        ' While the list is closed, the wheel event is marked handled so scrolling over the
        ' control leaves the selection alone; when the list is open, it scrolls normally.
        If cCombo.DroppedDown Then Return
        CType(e, System.Windows.Forms.HandledMouseEventArgs).Handled = True
    End Sub
#End Region

#Region "NoEdit"
    Public Overrides Property NoEdit() As Boolean
        Get
            Return MyBase.NoEdit
        End Get
        Set(ByVal Value As Boolean)
            MyBase.NoEdit = Value
            ' In addition to the base effects, the combo itself is disabled so the selection
            ' cannot be changed.
            cCombo.Enabled = Not Value
        End Set
    End Property
#End Region
End Class
