' Abstract base for table editors: it owns one DataAccessor bound to a data form's view and
' forwards the ITableEditor load, save, commit and rollback calls to it. The constructor taking an
' ApplicationCompleter and form builds that accessor and the user's permissions; the parameterless
' constructor leaves the accessor, form and permissions unset. For detail forms, LoadDetailData
' loads each foreign key's rows only once and then filters the default view to the current key,
' and ClearData resets both the data and that record of loaded keys. Events are raised only
' through protected overridable On* methods, which private interface members route to.
Partial Public MustInherit Class TableEditorBase
    Implements ITableEditor

    'Ersatz für PreferedHeight
    Public MustOverride ReadOnly Property PreferredHeight(ByVal realize As Boolean) As Integer Implements IPreferredSize.PreferredHeight
    Public MustOverride ReadOnly Property PreferredWidth(ByVal realize As Boolean) As Integer Implements IPreferredSize.PreferredWidth
    Public MustOverride Sub ReloadReferenceData() Implements ITableEditor.ReloadReferenceData

    Protected Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Event CheckAllData As EventHandler(Of ITableEditor.CheckAllDataEventArgs) Implements ITableEditor.CheckAllData
    Public Event CheckSavedState As EventHandler Implements ITableEditor.CheckSavedState
    Public Event DataChanged As EventHandler Implements ITableEditor.DataChanged
    Public Event RowDeleting As EventHandler(Of ITableEditor.RowDeletingEventArgs) Implements ITableEditor.RowDeleting
    ''' <summary>
    ''' Raised whenever the accessor reports a column change; the column-change arguments are
    ''' dropped and EventArgs.Empty is passed on.
    ''' </summary>
    Public Event DataAccessorDataChanged As EventHandler

    Protected Overridable Sub OnCheckAllData(ByVal e As ITableEditor.CheckAllDataEventArgs)
        RaiseEvent CheckAllData(Me, e)
    End Sub
    ''' <summary>
    ''' The private interface implementations let ITableEditor callers raise the events while
    ''' subclasses still intercept them by overriding the protected On* methods.
    ''' </summary>
    Private Sub OnCheckAllData_interface(ByVal e As ITableEditor.CheckAllDataEventArgs) Implements ITableEditor.OnCheckAllData
        OnCheckAllData(e)
    End Sub

    Protected Overridable Sub OnCheckSavedState(ByVal e As EventArgs)
        RaiseEvent CheckSavedState(Me, e)
    End Sub
    Private Sub OnCheckSavedState_interface(ByVal e As EventArgs) Implements ITableEditor.OnCheckSavedState
        OnCheckSavedState(e)
    End Sub

    Protected Overridable Sub OnDataChanged(ByVal e As EventArgs)
        RaiseEvent DataChanged(Me, e)
    End Sub
    Private Sub OnDataChanged_interface(ByVal e As EventArgs) Implements ITableEditor.OnDataChanged
        OnDataChanged(e)
    End Sub

    Protected Overridable Sub OnRowDeleting(ByVal e As ITableEditor.RowDeletingEventArgs)
        RaiseEvent RowDeleting(Me, e)
    End Sub

    Protected Overridable Sub OnDataAccessorDataChanged(ByVal e As EventArgs)
        RaiseEvent DataAccessorDataChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Declared WithEvents so the Handles clause below is attached as soon as the constructor
    ''' assigns the accessor.
    ''' </summary>
    Private WithEvents myDataAccessor As DataAccessor
    Private Sub myDataAccessor_DataChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs) Handles myDataAccessor.DataChanged
        OnDataAccessorDataChanged(EventArgs.Empty)
    End Sub


    Private myApplicationCompleter As ApplicationCompleter
    Private myDataForm As DataFormBase
    Private myDetailReferenceValue As Guid
    Private myCurrentUserPermissions As PermissionSet
    ''' <summary>
    ''' Used as a set: each loaded foreign key is stored as both key and value, so Contains tells
    ''' whether that key's rows are already in the table.
    ''' </summary>
    Private myLoadedForeignKeys As New System.Collections.Hashtable()


    Protected Sub New(ByVal applicationCompleter As ApplicationCompleter, ByVal dataForm As DataFormBase)
        MyBase.New()
        InitializeComponent()
        If applicationCompleter Is Nothing Then Throw New System.ArgumentNullException("applicationCompleter")
        If dataForm Is Nothing Then Throw New System.ArgumentNullException("dataForm")

        Me.myApplicationCompleter = applicationCompleter
        Me.myDataForm = dataForm
        ' Must come after myDataForm is assigned, because DetailReferenceField reads it; for
        ' non-detail forms the accessor receives Nothing as reference field.
        Me.myDataAccessor = New DataAccessor(Me.myApplicationCompleter.DBFactory, Me.myDataForm.View, DetailReferenceField)
        Me.myCurrentUserPermissions = Me.myDataForm.View.GetCurrentUserPermissions(applicationCompleter.RoleMembershipChecker)
        ' Bitwise And keeps only operations both granted to the user and allowed by the table,
        ' e.g. granted insert and delete with a table maximum of insert only leaves just insert.
        Me.myCurrentUserPermissions.Operations = Me.myCurrentUserPermissions.Operations And dataForm.Table.MaxUIOperations
    End Sub

    Protected ReadOnly Property ApplicationCompleter() As ApplicationCompleter
        Get
            Return Me.myApplicationCompleter
        End Get
    End Property

    Protected ReadOnly Property DataAccessor() As DataAccessor
        Get
            Return Me.myDataAccessor
        End Get
    End Property

    ''' <summary>
    ''' Yields Nothing unless the form is a DetailForm, so members that use its Name need a detail
    ''' form.
    ''' </summary>
    Protected ReadOnly Property DetailReferenceField() As MiraRex.ApplicationCreator.FieldTypes.ReferenceField
        Get
            If TypeOf Me.myDataForm Is DetailForm Then
                Return CType(Me.myDataForm, DetailForm).ReferenceField
            End If
            Return Nothing
        End Get
    End Property

    Protected Property DetailReferenceValue() As Guid
        Get
            Return Me.myDetailReferenceValue
        End Get
        Set(ByVal Value As Guid)
            Me.myDetailReferenceValue = Value
        End Set
    End Property

    Protected ReadOnly Property CurrentUserPermissions() As PermissionSet
        Get
            Return Me.myCurrentUserPermissions
        End Get
    End Property

    Protected Function MessageBoxCaption() As String
        ' Requires the editor to be hosted on a MasterFormEditor; any other parent form makes the
        ' cast throw.
        Return CType(Me.ParentForm, MasterFormEditor).MessageBoxCaption
    End Function


#Region "ITableEditor Implementation"
    Public ReadOnly Property DataForm() As DataFormBase Implements ITableEditor.DataForm
        Get
            Return Me.myDataForm
        End Get
    End Property

    ''' <summary>
    ''' prepareForCachingForm is not used here; clearing the key set makes the next LoadDetailData
    ''' query the database again.
    ''' </summary>
    Public Overridable Sub ClearData(ByVal prepareForCachingForm As Boolean) Implements ITableEditor.ClearData
        Me.myDataAccessor.ClearData()
        Me.myLoadedForeignKeys.Clear()
    End Sub

    Public Overridable Sub LoadData() Implements ITableEditor.LoadData
        Me.myDataAccessor.LoadData()
        ' Raised after loading so listeners re-check whether unsaved changes exist.
        OnCheckSavedState(EventArgs.Empty)
    End Sub

    Public Overridable Sub LoadDetailData(ByVal foreignKey As Guid) Implements ITableEditor.LoadDetailData
        Me.myDetailReferenceValue = foreignKey
        ' Rows of earlier keys stay in the table, so loading A, then B, then A again queries only
        ' twice and the third call merely refilters.
        If Not Me.myLoadedForeignKeys.Contains(foreignKey) Then
            Me.myDataAccessor.LoadData(True, Me.myDetailReferenceValue)
            Me.myLoadedForeignKeys.Add(foreignKey, foreignKey)
        End If
        ' Produces a filter such as Name = 'guid-text'; this is what hides the rows of other
        ' loaded keys from the view.
        Me.myDataAccessor.Data.Tables(0).DefaultView.RowFilter = _
            String.Format("{0} = '{1}'", Me.DetailReferenceField.Name, Me.myDetailReferenceValue.ToString())
        OnCheckSavedState(EventArgs.Empty)
    End Sub

    Public Function GetLoadedPrimaryKeys() As Guid() Implements ITableEditor.GetLoadedPrimaryKeys
        Dim keys As New System.Collections.Generic.List(Of Guid)()
        For Each row As DataRow In Me.DataAccessor.Data.Tables(0).Rows
            ' Detached rows are not part of the table yet and are skipped.
            If row.RowState = DataRowState.Detached Then Continue For
            If row.RowState = DataRowState.Deleted Then
                ' A deleted row's current values cannot be read, so its key comes from the
                ' Original version; deleted rows are still reported.
                keys.Add(CType(row("ID", DataRowVersion.Original), Guid))
            Else
                keys.Add(CType(row("ID"), Guid))
            End If
        Next
        Return keys.ToArray()
    End Function

    Public Sub AnnounceSavingBeforeTransaction(ByVal tablesModifiedByBusinessRules As ObjectSet(Of Table)) Implements ITableEditor.AnnounceSavingBeforeTransaction
        Me.myDataAccessor.AnnounceSavingBeforeTransaction()
    End Sub

    Public Sub AnnounceSaving(ByVal transaction As System.Data.IDbTransaction, ByVal tablesModifiedByBusinessRules As ObjectSet(Of Table)) Implements ITableEditor.AnnounceSaving
        Me.myDataAccessor.AnnounceSaving(transaction)
    End Sub

    Public Overridable Sub FinishSaving(ByVal transaction As System.Data.IDbTransaction, ByVal tablesModifiedByBusinessRules As ObjectSet(Of Table)) Implements ITableEditor.FinishSaving
        Me.myDataAccessor.FinishSaving(transaction)
        ' Merges the accessor's tables changed by business rules into the caller's set, so one set
        ' collects them across all editors.
        tablesModifiedByBusinessRules.Include(Me.myDataAccessor.TablesModifiedByBusinessRules)
    End Sub

    Public Overridable Sub FinishSavingAfterTransaction(ByVal tablesModifiedByBusinessRules As ObjectSet(Of Table), ByVal exception As System.Exception) Implements ITableEditor.FinishSavingAfterTransaction
        Me.myDataAccessor.FinishSavingAfterTransaction(exception)
        tablesModifiedByBusinessRules.Include(Me.myDataAccessor.TablesModifiedByBusinessRules)
    End Sub

    Public Overridable Sub SaveData(ByVal transaction As System.Data.IDbTransaction, ByVal rowState As System.Data.DataRowState, ByVal tablesModifiedByBusinessRules As ObjectSet(Of Table)) Implements ITableEditor.SaveData
        Me.myDataAccessor.SaveData(transaction, rowState)
        tablesModifiedByBusinessRules.Include(Me.myDataAccessor.TablesModifiedByBusinessRules)
    End Sub

    Public ReadOnly Property ContainsPrimaryKey(ByVal primaryKey As Guid) As Boolean
        Get
            ' Rows.Find needs a primary key on the table and searches every loaded row, ignoring
            ' the view's filter.
            Return Not Me.myDataAccessor.Data.Tables(0).Rows.Find(primaryKey) Is Nothing
        End Get
    End Property

    Public ReadOnly Property ContainsDetailRows() As Boolean Implements ITableEditor.ContainsDetailRows
        Get
            ' Counts only rows visible through the filter, so for detail forms it covers the
            ' current foreign key alone.
            Return Me.myDataAccessor.Data.Tables(0).DefaultView.Count > 0
        End Get
    End Property

    Public Sub DeleteAllDetailRows() Implements ITableEditor.DeleteAllDetailRows
        ' With no tables loaded there is nothing to delete.
        If Me.myDataAccessor.Data.Tables.Count <= 0 Then Return
        ' Returns without deleting when Delete is not granted and the reference field cascades
        ' deletes.
        If Not Me.myCurrentUserPermissions.IsGranted(Operations.DeleteFromFirstTable) AndAlso TypeOf Me.myDataForm Is DetailForm AndAlso CType(Me.myDataForm, DetailForm).ReferenceField.CascadeDeletes Then
            Return
        End If
        ' Only rows visible in the default view, the current foreign key's rows, are marked
        ' deleted; they go to the database on the next save.
        For Each rowView As DataRowView In Me.myDataAccessor.Data.Tables(0).DefaultView
            rowView.Row.Delete()
        Next
    End Sub

    ''' <summary>
    ''' Default is a no-op; subclasses with their own edit controls override this and
    ''' EndCurrentEdit.
    ''' </summary>
    Public Overridable Sub CancelCurrentEdit() Implements ITableEditor.CancelCurrentEdit
        ' do nothing on default
    End Sub

    Public Overridable Sub EndCurrentEdit() Implements ITableEditor.EndCurrentEdit
        ' do nothing on default
    End Sub

    Public Overridable ReadOnly Property HasChanges() As Boolean Implements ITableEditor.HasChanges
        Get
            ' Checks the whole data set, so changes under other loaded foreign keys count even
            ' when filtered out of view.
            Return Me.myDataAccessor.Data.HasChanges()
        End Get
    End Property

    Public Overridable Sub ForgetChangesForRollback() Implements ITableEditor.ForgetChangesForRollback
        ' Rollback and commit handling are left entirely to the accessor; the Boolean result of
        ' the commit merge is passed through unchanged.
        Me.myDataAccessor.ForgetChangesForRollback()
    End Sub

    Public Function MergeAndAcceptChangesForCommit() As Boolean Implements ITableEditor.MergeAndAcceptChangesForCommit
        Return Me.myDataAccessor.MergeAndAcceptChangesForCommit()
    End Function

    Public ReadOnly Property Accessor() As DataAccessor Implements ITableEditor.Accessor
        Get
            ' Returns the same object as the protected DataAccessor property, exposed for
            ' interface callers.
            Return Me.myDataAccessor
        End Get
    End Property
#End Region

End Class
