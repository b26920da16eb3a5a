''' <summary>
''' Defines the methods and properties
''' exposed by editor controls.
''' </summary>
Public Interface ITableEditor
    Inherits IPreferredSize

#Region "Form State"
    ''' <summary>
    ''' Occurs when the saved state of the data should be checked.
    ''' </summary>
    Event CheckSavedState As EventHandler

    ''' <summary>
    ''' Occurs when data has been changed.
    ''' </summary>
    Event DataChanged As EventHandler

    ''' <summary>
    ''' Occurs when all data is requested to be checked.
    ''' </summary>
    Event CheckAllData As EventHandler(Of CheckAllDataEventArgs)

    ''' <summary>
    ''' Hints the editor to check whether the current row can be deleted.
    ''' This includes possible detail rows.
    ''' </summary>
    Event RowDeleting As EventHandler(Of RowDeletingEventArgs)

    ''' <summary>
    ''' Raises the <see cref="CheckSavedState">CheckSavedState</see> event.
    ''' </summary>
    ''' <param name="e">Additional Informationen.</param>
    Sub OnCheckSavedState(ByVal e As EventArgs)

    ''' <summary>
    ''' Raises the <see cref="DataChanged">DataChanged</see> event.
    ''' </summary>
    ''' <param name="e">Additional Informationen.</param>
    Sub OnDataChanged(ByVal e As System.EventArgs)

    ''' <summary>
    ''' Raises the <see cref="CheckAllData">CheckAllData</see> event.
    ''' </summary>
    ''' <param name="e">Additional Informationen.</param>
    Sub OnCheckAllData(ByVal e As CheckAllDataEventArgs)
#End Region

#Region "Form stuff"
    ''' <summary>
    ''' Gibt den Form an, auf dem die Editor-Control platziert ist.
    ''' </summary>
    ReadOnly Property DataForm() As DataFormBase
#End Region


#Region "Current record methods"
    ''' <summary>
    ''' Makes the editor clear its data.
    ''' </summary>
    Sub ClearData(ByVal prepareForCachingForm As Boolean)

    ''' <summary>
    ''' Loads all data that is not specific to the current row.
    ''' </summary>
    Sub LoadData()

    ''' <summary>
    ''' Loads all detail rows for the specified foreign key.
    ''' </summary>
    ''' <param name="foreignKey">Der Wert des Foreign Key, für welchen die Detail-Rows
    ''' geladen werden sollen.</param>
    Sub LoadDetailData(ByVal foreignKey As Guid)

    ' called by ApplicationCompleter before the data is saved anywhere
    Sub AnnounceSavingBeforeTransaction(ByVal tablesModifiedByBusinessRules As ObjectSet(Of Table))

    ' called at the beginning of transaction by ApplicationCompleter
    Sub AnnounceSaving(ByVal transaction As Data.IDbTransaction, ByVal tablesModifiedByBusinessRules As ObjectSet(Of Table))

    ' called at the end of transaction by ApplicationCompleter
    Sub FinishSaving(ByVal transaction As Data.IDbTransaction, ByVal tablesModifiedByBusinessRules As ObjectSet(Of Table))

    ' called after the Transaction is committed by ApplicationCompleter
    Sub FinishSavingAfterTransaction(ByVal tablesModifiedByBusinessRules As ObjectSet(Of Table), ByVal exception As Exception)

    ' called within the transaction by ApplicationCompleter
    Sub SaveData(ByVal transaction As Data.IDbTransaction, ByVal rowState As Data.DataRowState,
                 ByVal tablesModifiedByBusinessRules As ObjectSet(Of Table))
#End Region

#Region "Details records methods"
    ''' <summary>
    ''' Gibt an, ob Detail-Zeilen zum Hauptdatensatz gehören.
    ''' </summary>
    ReadOnly Property ContainsDetailRows() As Boolean

    ''' <summary>
    ''' Löscht die Detail-Zeilen der aktuellen Datenzeile.
    ''' </summary>
    Sub DeleteAllDetailRows()
#End Region

#Region "Accept/Abort changes"
    ''' <summary>
    ''' Aborts all changes made to the current row.
    ''' </summary>
    Sub CancelCurrentEdit()

    ''' <summary>
    ''' To be called to accept outstanding changes of the current record.
    ''' </summary>
    Sub EndCurrentEdit()

#End Region

#Region "Methods to guard cross table transactions"
    ''' <summary>
    ''' Gibt die Primary Keys der momentan im Editor geladenen Rows
    ''' zurück.
    ''' </summary>
    ''' <returns>Ein Array der Primary Keys der geladenen Rows.</returns>
    Function GetLoadedPrimaryKeys() As Guid()

    ''' <summary>
    ''' Fragt ab, ob Änderungen im Editor vorgenommen wurden.
    ''' </summary>
    ''' <value>True, wenn Änderungen vorgenommen wurden, ansonsten
    ''' False.</value>
    ReadOnly Property HasChanges() As Boolean


    ''' <summary>
    ''' Verwirft alle Änderungen, die im Editor vorgenommen wurden.
    ''' </summary>
    Sub ForgetChangesForRollback()


    ''' <summary>
    ''' Accepts any changes for the commit.
    ''' </summary>
    ''' <returns>False, if the changes cannot be merged, ansonsten True.</returns>
    Function MergeAndAcceptChangesForCommit() As Boolean
#End Region

#Region "Access"
    '   Accessor between tables and controls.
    ReadOnly Property Accessor() As DataAccessor

    '   reloads all reference data
    Sub ReloadReferenceData()

#End Region

#Region "Event argument classes"
    ''' <summary>
    ''' Bietet die Daten für das Ereignis CheckAllData.
    ''' </summary>
    Class CheckAllDataEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' AllDataIsValid starts as False until a handler sets it.
        ''' </summary>
        Public Sub New()
        End Sub

        Private myAllDataIsValid As Boolean

        ''' <summary>
        ''' True, wenn alle Daten gültig sind, ansonsten False.
        ''' </summary>
        Public Property AllDataIsValid() As Boolean
            Get
                Return myAllDataIsValid
            End Get
            Set(ByVal value As Boolean)
                myAllDataIsValid = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Bietet die Daten, die benötigt werden, um zu identifizieren, ob die Zeile
    ''' gelöscht werden darf.
    ''' </summary>
    Class RowDeletingEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' IsDeleteAllowed starts as False and ErrorForm as Nothing, so deletion stays disallowed
        ''' unless a handler allows it.
        ''' </summary>
        Public Sub New()
        End Sub

        Private myIsDeleteAllowed As Boolean
        ''' <summary>
        ''' Set when deletion is refused, to show the reasons; otherwise it remains Nothing.
        ''' </summary>
        Private myErrorForm As DetailForm

        ''' <summary>
        ''' True, wenn die Zeile gelöscht werden darf, ansonsten False.
        ''' </summary>
        Public Property IsDeleteAllowed() As Boolean
            Get
                Return myIsDeleteAllowed
            End Get
            Set(ByVal value As Boolean)
                myIsDeleteAllowed = value
            End Set
        End Property

        ''' <summary>
        ''' The form that gives reasons for not deleting the row, or Nothing.
        ''' </summary>
        Public Property ErrorForm() As DetailForm
            Get
                Return myErrorForm
            End Get
            Set(ByVal value As DetailForm)
                myErrorForm = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Event data for a saved row: the open transaction and the row's DataRowState at saving time.
    ''' </summary>
    Class DataSavedEventArgs
        Inherits EventArgs

        Sub New(ByVal transaction As IDbTransaction, ByVal rowState As DataRowState)
            ' A transaction is required. rowState tells handlers whether the row was added,
            ' modified or deleted.
            If transaction Is Nothing Then Throw New ArgumentNullException("transaction")
            myTransaction = transaction
            myRowState = rowState
        End Sub

        Private myTransaction As IDbTransaction
        Private myRowState As DataRowState

        ''' <summary>
        ''' Both values are fixed at construction and cannot be changed later.
        ''' </summary>
        ReadOnly Property Transaction() As IDbTransaction
            Get
                Return myTransaction
            End Get
        End Property


        ReadOnly Property RowState() As DataRowState
            Get
                Return myRowState
            End Get
        End Property

    End Class

#End Region

End Interface
