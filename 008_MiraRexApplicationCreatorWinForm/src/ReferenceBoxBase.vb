' Provides a reference editor that holds a Guid pointing to a row of the field's master table,
' with Guid.Empty meaning no reference and DBNull.Value on the database side. The value changes
' through Search, Clear, or assignments to Value and DBValue, while Browse opens the master
' table's form. Search uses either a find dialog or a searcher supplied by a
' ReferenceFieldPrimaryKeyGetterHint on the field. Every stored change passes through
' RaiseChangeEvents, which fires the change events in a fixed order unless SuppressEvents is set.
' Search, Browse and the Field setter depend on the ApplicationCompleter passed to the second
' constructor.
Imports System.ComponentModel
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.WinForms.Hints
Imports MiraRex.WinForms.Controls

Public Class ReferenceBoxBase
    Inherits MiraRex.WinForms.Controls.ReferenceBox
    Implements IDataControl, IReferenceControl, IFullySelectableControl

#Region "Events"
    Public Event ContentChanged As EventHandler Implements IDataControl.ContentChanged
    Protected Sub OnContentChanged()
        RaiseEvent ContentChanged(Me, EventArgs.Empty)
    End Sub

    Public Event DatabaseValueChanged As EventHandler Implements IDataControl.DatabaseValueChanged
    Protected Sub OnDatabaseValueChanged()
        RaiseEvent DatabaseValueChanged(Me, EventArgs.Empty)
    End Sub

    Public Event ValueChanged As EventHandler
    Protected Sub OnValueChanged()
        RaiseEvent ValueChanged(Me, EventArgs.Empty)
    End Sub

    Public Event DBValueChanged As EventHandler
    Protected Sub OnDBValueChanged()
        RaiseEvent DBValueChanged(Me, EventArgs.Empty)
    End Sub

    Public Event NoEditChanged As EventHandler Implements IDataControl.NoEditChanged
    Protected Sub OnNoEditChanged()
        RaiseEvent NoEditChanged(Me, EventArgs.Empty)
    End Sub
#End Region

    ''' <summary>
    ''' Maps Nothing and DBNull to Guid.Empty and casts anything else to Guid, so a boxed value of
    ''' another type throws an InvalidCastException.
    ''' </summary>
    Private Shared Function DBGuid(ByVal value As Object) As System.Guid
        If value Is Nothing OrElse Convert.IsDBNull(value) Then
            Return System.Guid.Empty
        Else
            Return CType(value, System.Guid)
        End If
    End Function

#Region "Methode: Create"
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal applicationCompleter As ApplicationCompleter, ByVal field As ReferenceField)
        InitializeComponent()
        ' The argument is checked before SetField, which needs the completer to register with the
        ' data change notifier.
        If applicationCompleter Is Nothing Then Throw New ArgumentNullException("applicationCompleter")
        myApplicationCompleter = applicationCompleter
        SetField(field)
    End Sub
#End Region

#Region "Methode: Register for Data Changes"
    ''' <summary>
    ''' Stores the field, registers this control for data change notifications, and hides the browse
    ''' button when the master table has no form to open; the field must not be Nothing because its
    ''' MasterTable is read.
    ''' </summary>
    Private Sub SetField(ByVal field As ReferenceField)
        myField = field
        myApplicationCompleter.DataChangeNotifier.RegisterForChanges(Me)
        If field.MasterTable.MasterForm Is Nothing Then BrowseVisible = False
    End Sub
#End Region

#Region "Methode: DatabaseValueChanged, Value ändern"
    Private Sub SetDBValueInternal(ByVal value As System.Guid)
        ' Compares against DBValue through the overridable getter, so a subclass's view of the
        ' current value decides whether anything changed; an equal value returns without raising
        ' events.
        If value.Equals(DBGuid(DBValue)) Then Return
        myValue = DBGuid(value)
        RaiseChangeEvents()
    End Sub
#End Region

#Region "Methode: Innere Event Handler"
    Private Sub ReferenceBoxBase_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        BrowseIsPossible = True
    End Sub

    Private Sub ReferenceBox_SearchClicked(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.SearchClicked
        Search()
    End Sub

    Private Sub ReferenceBoxBase_ClearClicked(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ClearClicked
        ' After clearing, focus is put back on the inner control.
        Clear()
        SelectFullContent()
    End Sub

    Private Sub ReferenceBox_BrowseClicked(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.BrowseClicked
        Browse()
    End Sub
#End Region

#Region "ValueChanged"
    Private mySuppressEvents As Boolean
    Protected Property SuppressEvents() As Boolean
        Get
            Return mySuppressEvents
        End Get
        Set(ByVal Value As Boolean)
            mySuppressEvents = Value
        End Set
    End Property
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", _
      "CA1030:UseEventsWhereAppropriate")> _
    Protected Sub RaiseChangeEvents()
        ' While SuppressEvents is set the value is still stored but nothing fires, so whoever sets
        ' it must reset it and raise the events itself.
        If SuppressEvents Then Return
        OnValueChanged()
        OnContentChanged()
        OnDBValueChanged()
        OnDatabaseValueChanged()
    End Sub
#End Region

#Region "Property: ApplicationCompleter"
    Private myApplicationCompleter As ApplicationCompleter
    Public ReadOnly Property ApplicationCompleter() As ApplicationCompleter
        Get
            Return myApplicationCompleter
        End Get
    End Property
#End Region

#Region "Property: Field"
    Private myField As ReferenceField
    ''' <summary>
    ''' Shadows the base Field; the setter accepts any Field but hands it to SetField, which takes a
    ''' ReferenceField, so a field of another type fails that conversion.
    ''' </summary>
    Public Shadows Property Field() As Field Implements IDataControl.Field
        Get
            Return myField
        End Get
        Set(ByVal Value As Field)
            SetField(Value)
        End Set
    End Property
#End Region

#Region "Property: MasterTable"
    Public ReadOnly Property MasterTable() As Table Implements IReferenceControl.MasterTable
        Get
            Return myField.MasterTable
        End Get
    End Property
#End Region

#Region "Methode: Aktuellen Wert lesen"
    ''' <summary>
    ''' Guid.Empty stands for no reference; DBValue turns it into DBNull.Value.
    ''' </summary>
    Private myValue As System.Guid = System.Guid.Empty
    ''' <summary>
    ''' Setzt oder liest den aktuell im Control befindlichen Wert.
    ''' </summary>
    Public Overridable Property Value() As System.Guid
        Get
            Return myValue
        End Get
        Set(ByVal Value As System.Guid)
            If Value.Equals(myValue) Then Return
            myValue = Value
            RaiseChangeEvents()
        End Set
    End Property
    ''' <summary>
    ''' Example: a myValue of Guid.Empty reads back as DBNull.Value; writing a DataRowView uses its
    ''' first column as the key, and anything else goes through DBGuid, so writing Nothing or DBNull
    ''' clears the value.
    ''' </summary>
    Public Overridable Property DBValue() As Object
        Get
            If myValue.Equals(System.Guid.Empty) Then
                Return DBNull.Value
            Else
                Return myValue
            End If
        End Get
        Set(ByVal Value As Object)
            If TypeOf Value Is DataRowView Then
                SetDBValueInternal(CType(DirectCast(Value, DataRowView)(0), System.Guid))
            Else
                SetDBValueInternal(DBGuid(Value))
            End If
        End Set
    End Property
#End Region

#Region "Methode: Suche ausführen"
    Public Overridable Sub Search()
        ' When the field carries this hint, its searcher replaces the standard find dialog.
        Dim h As ReferenceFieldPrimaryKeyGetterHint = Field.Hints.FindFirst(Of ReferenceFieldPrimaryKeyGetterHint)()
        If h Is Nothing Then
            ' Adding a new row is offered only if AddNewRowOnSearchAllowed is True and the current
            ' user may insert into the master table's edit view; AndAlso skips the permission
            ' check when the flag is off.
            Dim r As FindResult = FindDialog.FindPrimaryKey(myApplicationCompleter, MasterTable, myAddNewRowOnSearchAllowed AndAlso _
                MasterTable.EditView.GetCurrentUserPermissions(myApplicationCompleter.RoleMembershipChecker).IsGranted(Operations.InsertIntoFirstTable))
            If r.ResultType = FindResult.FindResultType.KeyFound Then
                ' The key is written only when it differs; ContentChanged and DatabaseValueChanged
                ' are then also raised directly, independent of SuppressEvents.
                If Not Field.AreValuesEqual(DBValue, r.FoundPrimaryKey) Then
                    DBValue = r.FoundPrimaryKey
                    OnContentChanged()
                    OnDatabaseValueChanged()
                End If
            ElseIf r.ResultType = FindResult.FindResultType.NewRowRequested Then
                ' When the user asks for a new row, the master form is opened and receives the
                ' return info from GetReferenceFieldReturnInfo, which may be Nothing.
                myApplicationCompleter.ShowDatabaseForm(MasterTable.MasterForm, True).ReferenceFieldReturnInfo = GetReferenceFieldReturnInfo()
            End If
            r = Nothing
        Else
            Dim p As System.Guid = h.PrimaryKeySearcher.SearchPrimaryKey(New SearchPrimaryKeyArgs(MasterTable))
            ' Guid.Empty from the hint's searcher means nothing was chosen and leaves the value
            ' unchanged.
            If p <> System.Guid.Empty AndAlso Not Field.AreValuesEqual(DBValue, p) Then
                DBValue = p
                OnContentChanged()
                OnDatabaseValueChanged()
            End If
        End If
        SelectFullContent()
    End Sub
#End Region

#Region "Methode: Löschen"
    Public Overridable Sub Clear()
        ' DBNull becomes Guid.Empty through DBGuid, so events fire only if a reference was set.
        DBValue = DBNull.Value
        SelectFullContent()
    End Sub
#End Region

#Region "Referenzdatenanzeige aktualisieren"
    ''' <summary>
    ''' Walks up the parent chain to the nearest IPositionedTableEditor and pairs this control with
    ''' that editor's current key; it returns Nothing when NoEdit is on, when no such ancestor
    ''' exists, or when that key is Guid.Empty.
    ''' </summary>
    Private Function GetReferenceFieldReturnInfo() As ReferenceFieldReturnInfo
        If NoEdit Then Return Nothing
        Dim c As Control = MyBase.Parent
        While Not c Is Nothing AndAlso Not TypeOf c Is IPositionedTableEditor
            c = c.Parent
        End While
        Dim pte As IPositionedTableEditor = TryCast(c, IPositionedTableEditor)
        If pte Is Nothing OrElse pte.CurrentPrimaryKey = System.Guid.Empty Then Return Nothing
        Return New ReferenceFieldReturnInfo(Me, pte.CurrentPrimaryKey)
    End Function
    Public Overridable Sub Browse()
        Dim f As MasterFormEditor = myApplicationCompleter.ShowDatabaseForm(MasterTable.MasterForm, Value)
        ' When no form is returned, no return info is attached.
        If f Is Nothing Then Return
        f.ReferenceFieldReturnInfo = GetReferenceFieldReturnInfo()
    End Sub
#End Region

#Region "IfcDataControl"
    Public Property DatabaseValue() As Object Implements IDataControl.DatabaseValue
        Get
            Return DBValue
        End Get
        Set(ByVal Value As Object)
            DBValue = Value
        End Set
    End Property

#End Region

#Region "GotFocus"
    Public Overridable Sub SelectFullContent() Implements IFullySelectableControl.SelectFullContent
        ' Focuses the first child of the inner panel, so cPanel must contain at least one control.
        cPanel.Controls(0).Focus()
    End Sub
#End Region

#Region "Auto Search on add new"
    ''' <summary>
    ''' Defaults to True, so Search offers new rows unless a caller turns this off.
    ''' </summary>
    Private myAddNewRowOnSearchAllowed As Boolean = True
    Public Property AddNewRowOnSearchAllowed() As Boolean
        Get
            Return myAddNewRowOnSearchAllowed
        End Get
        Set(ByVal Value As Boolean)
            myAddNewRowOnSearchAllowed = Value
        End Set
    End Property
#End Region

#Region "ReloadReferenceData"
    ''' <summary>
    ''' Empty in the base; ReferenceComboBox overrides it to reload its list.
    ''' </summary>
    Public Overridable Sub ReloadReferenceData() Implements IReferenceControl.ReloadReferenceData
    End Sub
#End Region

#Region "NoEdit"
    Private myNoEdit As Boolean
    Public Overridable Property NoEdit() As Boolean Implements IDataControl.NoEdit
        Get
            Return myNoEdit
        End Get
        Set(ByVal Value As Boolean)
            ' Unchanged values return early so NoEditChanged fires only on a real change; the
            ' search and clear buttons then follow the new state.
            If Value = myNoEdit Then Return
            myNoEdit = Value
            SearchEnabled = Not myNoEdit
            ClearEnabled = Not myNoEdit
            OnNoEditChanged()
        End Set
    End Property
    Public Overrides Property ClearEnabled() As Boolean
        Get
            Return MyBase.ClearEnabled
        End Get
        Set(ByVal Value As Boolean)
            ' The new value is ANDed with Not NoEdit, so the clear button stays disabled while
            ' NoEdit is on, whatever a caller assigns.
            MyBase.ClearEnabled = Value And Not NoEdit
        End Set
    End Property
#End Region
End Class
