' Guides the user through undoing one logged row change. The intro step loads the change-log row,
' finds the logged table by its stored name, checks permissions and whether the target row still
' exists, and picks an undo step by change type. Each undo step loads or creates the target row,
' puts the logged old values over it and lets the user review them, with the field business rules
' run after every edit. Committing an undo step only validates the row; the lasting save happens
' in DoWork, which can then open the row's form. A generic factory at the end maps a wizard step
' type to a control type.
Imports MiraRex.ApplicationCreator.DataAccessorTypes
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.TableTypes

Public Class UndoLoggedRowChangeWizard
    Inherits Wizards.WizardBase

#Region " Steps "

    ''' <summary>
    ''' Holds the state that later steps read through GetFirstStep: the caller's transaction, the
    ''' change-log row and the resolved logged table. The row and the table are set in
    ''' InitializeStep, so the properties built on them work only after it has run.
    ''' </summary>
    Private Class IntroStep
        Inherits Wizards.FieldValuePairWizardStep

        Private myTransaction As IDbTransaction
        Private myRowChangeLogTable As RowChangeLogTable
        Private myRowChangeLogPrimaryKey As Guid
        Private myRowChangeLogTableRow As DataRow
        Private myLoggedTable As Table

        Sub New(ByVal dbTransaction As IDbTransaction, ByVal changeLogTable As RowChangeLogTable,
                ByVal changeLogPrimaryKey As Guid)
            MyBase.New("Intro")

            ' A missing table or an empty key is rejected at construction, before any lookup
            ' happens.
            If changeLogTable Is Nothing Then
                Throw New ArgumentNullException("rowChangeLogTable")
            End If

            If changeLogPrimaryKey = Guid.Empty Then
                Throw New ArgumentNullException("rowChangeLogPrimaryKey")
            End If

            ' The transaction may be Nothing. Lookups then pass Nothing on, and the save later
            ' opens its own connection.
            myTransaction = dbTransaction
            myRowChangeLogTable = changeLogTable
            myRowChangeLogPrimaryKey = changeLogPrimaryKey
        End Sub

        ReadOnly Property Transaction() As IDbTransaction
            Get
                Return myTransaction
            End Get
        End Property

        ''' <summary>
        ''' Searches the primary key field of the logged table for the logged row id within the
        ''' step's transaction; any key returned means the row exists.
        ''' </summary>
        Public Function TargetRowExists() As Boolean
            Return LoggedTable.FindPrimaryKeys(Transaction, LoggedTable.PrimaryKeyField,
                                               RowChangeLogTableRow(RowChangeLogTable.LoggedRowIdField.Name), 1,
                                               False).Length > 0
        End Function

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()
            FriendlyName = "Willkommen"

            myRowChangeLogTableRow =
                New TableAccessor(myRowChangeLogTable).FindRow(Transaction, myRowChangeLogPrimaryKey)
            ' The logged table is found by the name stored in the log row. Nothing is treated as
            ' "that table no longer exists", and the step then only shows an explanation and
            ' cannot go forward.
            myLoggedTable =
                DefaultObjects.ApplicationDescription.Database.Tables(
                    myRowChangeLogTableRow(RowChangeLogTable.LoggedTableNameField.Name))
            If myLoggedTable Is Nothing Then
                Description =
                    "Diese Änderung kann leider nicht mehr rückgängig gemacht werden, da die zugehörige Datenbankdatei unter dem angegebenen Namen nicht mehr existiert."
            Else
                ' The user's operations are cut down by a bitwise And to those the table allows in
                ' its UI. For example, a user who holds UpdateFirstTable on a table whose
                ' MaxUIOperations lacks it ends up without UpdateFirstTable, so an update on that
                ' table cannot be undone.
                Dim userOperations =
                    myLoggedTable.EditView.Permissions.GetCurrentUserPermissions.Operations _
                    And myLoggedTable.MaxUIOperations

                ' Each undo needs the opposite operation: undoing an insert deletes, undoing an
                ' update updates, and undoing a delete inserts. An insert or an update can only be
                ' undone while the row still exists, whereas a delete can only be undone while the
                ' row is absent. CanGoForward is set only when both checks pass.
                Select Case ChangeType
                    Case RowChangeTypeFieldValue.Insert
                        If (userOperations And Operations.DeleteFromFirstTable) = 0 Then
                            Description =
                                "Diese Hinzufügung kann nicht rückgängig gemacht werden, weil Sie die notwendigen Berechtigungen dafür nicht haben."
                        ElseIf TargetRowExists() Then
                            CanGoForward = True
                        Else
                            Description =
                                "Diese Hinzufügung kann nicht mehr rückgängig gemacht werden, weil der betreffende Datensatz nicht mehr existiert."
                        End If
                    Case RowChangeTypeFieldValue.Update
                        If (userOperations And Operations.UpdateFirstTable) = 0 Then
                            Description =
                                "Diese Änderung kann nicht rückgängig gemacht werden, weil Sie die notwendigen Berechtigungen dafür nicht haben."
                        ElseIf TargetRowExists() Then
                            CanGoForward = True
                        Else
                            Description =
                                "Diese Änderung kann nicht mehr rückgängig gemacht werden, weil der betreffende Datensatz nicht mehr existiert."
                        End If
                    Case RowChangeTypeFieldValue.Delete
                        If (userOperations And Operations.InsertIntoFirstTable) = 0 Then
                            Description =
                                "Diese Löschung kann nicht rückgängig gemacht werden, weil Sie die notwendigen Berechtigungen dafür nicht haben."
                        ElseIf TargetRowExists() Then
                            Description =
                                "Diese Löschung kann nicht rückgängig gemacht werden, weil der betreffende Datensatz bereits wiederhergestellt wurde."
                        Else
                            CanGoForward = True
                        End If
                End Select

                ' Only when the undo is possible is the welcome text shown, together with every
                ' non-system, non-hidden log field, each cloned, set to read-only and filled from
                ' the log row.
                If CanGoForward Then
                    Description =
                        String.Format(
                            "Dieser Assistent kann versuchen, diese aufgezeichnete Änderung an einem Datensatz rückgängig zu machen.{0}{0}Wählen Sie 'Weiter', um den Datensatz vor der Änderung zu sehen.",
                            Environment.NewLine)
                    For Each logField As Field In myRowChangeLogTable.Fields
                        If Not logField.IsSystemField _
                            AndAlso logField.UserInterface <> Field.UserInterfaceOption.Hidden Then
                            Dim newField As Field = logField.Clone(logField.IsNullable)
                            newField.UserInterface = Field.UserInterfaceOption.VisibleReadOnly
                            Data.Add(newField,
                                     myRowChangeLogTableRow(newField.Name))
                        End If
                    Next
                End If
            End If
        End Sub

        Public ReadOnly Property RowChangeLogTable() As RowChangeLogTable
            Get
                Return myRowChangeLogTable
            End Get
        End Property

        Public ReadOnly Property RowChangeLogPrimaryKey() As Guid
            Get
                Return myRowChangeLogPrimaryKey
            End Get
        End Property

        Public ReadOnly Property RowChangeLogTableRow() As DataRow
            Get
                Return myRowChangeLogTableRow
            End Get
        End Property

        Public ReadOnly Property LoggedTable() As Table
            Get
                Return myLoggedTable
            End Get
        End Property

        Public ReadOnly Property LoggedRowId() As Guid
            Get
                Return RowChangeLogTableRow(RowChangeLogTable.LoggedRowIdField.Name)
            End Get
        End Property

        Public ReadOnly Property RowChangeLogFieldValueTable() As RowChangeLogFieldValueTable
            Get
                Return RowChangeLogTable.FieldValueTable
            End Get
        End Property

        Public ReadOnly Property ChangeType() As RowChangeTypeFieldValue
            Get
                Return RowChangeLogTableRow(RowChangeLogTable.ChangeTypeField.Name)
            End Get
        End Property

        Public Function GetRowChangeLogFieldValueReader() As IDataReader
            Return _
                New DataAccessor(DefaultObjects.DBFactory, RowChangeLogTable.FieldValueTable.RowChangeLogField.DetailView,
                                 RowChangeLogTable.FieldValueTable.RowChangeLogField).ExecuteReader(Transaction,
                                                                                                    RowChangeLogPrimaryKey)
        End Function

        ''' <summary>
        ''' Reads the log row again and maps its change type to the matching undo step; any other
        ''' value throws.
        ''' </summary>
        Public Overrides Function GetNextStep() As Wizards.WizardStepBase
            Dim changeLoggedRow =
                New TableAccessor(myRowChangeLogTable).FindRow(Transaction, myRowChangeLogPrimaryKey)
            Select Case CType(changeLoggedRow(myRowChangeLogTable.ChangeTypeField.Name), RowChangeTypeFieldValue)
                Case RowChangeTypeFieldValue.Insert
                    Return New UndoInsertStep
                Case RowChangeTypeFieldValue.Update
                    Return New UndoUpdateStep
                Case RowChangeTypeFieldValue.Delete
                    Return New UndoDeleteStep
                Case Else
                    Throw New InvalidOperationException("Undefined row change.")
            End Select
        End Function

    End Class

    ''' <summary>
    ''' Holds the logic shared by the three undo steps. Subclasses decide whether the row can be
    ''' edited, whether changed fields are marked, and how the target row is obtained. The step
    ''' keeps the target row and its accessor: edits in Data are written into the row and run
    ''' through the field business rules, and CommitStep validates the row before saving.
    ''' </summary>
    Private MustInherit Class UndoStepBase
        Inherits Wizards.FieldValuePairWizardStep

        Private myTargetAccessor As TableAccessor
        Private myChangeLoggedRow As DataRow

        Protected MustOverride ReadOnly Property ReadonlyRow() As Boolean

        Protected MustOverride Function GetChangeLoggedRow() As DataRow

        Protected Sub New()
            MyBase.New("Undo")
        End Sub

        Protected ReadOnly Property TargetAccessor() As DataAccessor
            Get
                Return myTargetAccessor
            End Get
        End Property

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            Dim intro = Parent.GetFirstStep(Of IntroStep)
            ' A new accessor on the logged table is created on every initialisation. The
            ' subclasses' GetChangeLoggedRow relies on it, so it must be set before that call.
            myTargetAccessor = New TableAccessor(intro.LoggedTable)

            myChangeLoggedRow = GetChangeLoggedRow()
            ' Nothing means the target row was not found, which only the insert and update steps
            ' can return because they look the row up. The step then stays blocked and shows an
            ' explanation.
            If myChangeLoggedRow Is Nothing Then
                Description =
                    "Diese Änderung kann leider nicht mehr rückgängig gemacht werden, da der geänderte Datensatz nicht mehr existiert."
            Else
                ' First fills Data with the target row's current values for each visible
                ' non-system field, read-only when the subclass asks for it.
                For Each loggedField As Field In intro.LoggedTable.Fields
                    If Not loggedField.IsSystemField _
                        AndAlso loggedField.UserInterface <> Field.UserInterfaceOption.Hidden Then
                        Dim editField As Field = loggedField.Clone(loggedField.IsNullable)
                        If ReadonlyRow Then
                            editField.UserInterface = Field.UserInterfaceOption.VisibleReadOnly
                        End If
                        Data.Add(editField,
                                 myChangeLoggedRow(loggedField.Name))
                    End If
                Next

                Dim oldValueField As SerializableValueField(Of Object) = intro.RowChangeLogFieldValueTable.OldValueField
                Dim oldBlobValueField As BlobField = intro.RowChangeLogFieldValueTable.OldBlobValueField
                ' Then overwrites the fields named in the field-value log with their logged old
                ' values; log entries for fields not in Data are ignored. Blob fields take the raw
                ' blob column, and all other fields deserialise the generic old-value column. For
                ' example, a logged change to a visible field Name replaces the current Name with
                ' the old value, and in the update step its label gains " •".
                Using reader = intro.GetRowChangeLogFieldValueReader()
                    Do While reader.Read
                        Dim fieldName As String = CStr(reader(intro.RowChangeLogFieldValueTable.FieldNameField.Name))
                        If Data.Contains(fieldName) Then
                            If TypeOf TargetAccessor.Table.Fields(fieldName) Is BlobField Then
                                Data(fieldName).Value = reader(oldBlobValueField.Name)
                            Else
                                Data(fieldName).Value = oldValueField.Deserialize(reader(oldValueField.Name))
                            End If

                            If MarkChangedFields Then
                                Data(fieldName).Field.FriendlyName = Data(fieldName).Field.FriendlyName & " •"
                            End If
                        End If
                    Loop
                End Using

                CanGoForward = True
            End If
        End Sub

        Protected MustOverride ReadOnly Property MarkChangedFields() As Boolean

        ''' <summary>
        ''' Copies only the values that differ into the row, runs the field-based business rules on
        ''' the row, and then copies back any values the rules changed, so the form shows the row's
        ''' actual state.
        ''' </summary>
        Private Sub WriteFieldValuesToChangeLoggedRow()
            For Each pair As FieldValuePair In Data
                If Not Field.AreValuesEqual(myChangeLoggedRow(pair.Field.Name), pair.Value) Then
                    myChangeLoggedRow(pair.Field.Name) = pair.Value
                End If
            Next

            TargetAccessor.CallFieldBasedBusinessRules(myChangeLoggedRow,
                                                       Parent.GetFirstStep(Of IntroStep).Transaction)

            For Each pair As FieldValuePair In Data
                If Not Field.AreValuesEqual(myChangeLoggedRow(pair.Field.Name), pair.Value) Then
                    pair.Value = myChangeLoggedRow(pair.Field.Name)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Each value change in the form goes through the same write-and-rules pass, so values
        ''' derived by the rules are refreshed at once.
        ''' </summary>
        Private Sub UndoStepBase_PairValueChanged(ByVal sender As Object, ByVal e As FieldValuePairCollection.PairValueChangedEventArgs) _
            Handles Me.PairValueChanged
            WriteFieldValuesToChangeLoggedRow()
        End Sub

        ''' <summary>
        ''' Writes the latest values first so that validation sees them. The check with False treats
        ''' any result other than OK as an error. The check with True, according to the comments
        ''' below, differs only by warnings, which the user may accept. SaveChanges(False) here is
        ''' only a trial.
        ''' </summary>
        Public Overrides Function CommitStep() As Boolean
            WriteFieldValuesToChangeLoggedRow()

            If MyBase.CommitStep Then
                Dim trans As IDbTransaction = Parent.GetFirstStep(Of IntroStep).Transaction
                'Check for errors.
                If TargetAccessor.CheckRowDataIsValid(myChangeLoggedRow, False, trans) <> DataCheckResult.OK Then
                    DisplayErrorMessage(myChangeLoggedRow.RowError)
                ElseIf TargetAccessor.CheckRowDataIsValid(myChangeLoggedRow, True, trans) = DataCheckResult.OK Then
                    'No errors at all. Save changes.
                    Return SaveChanges(False)
                ElseIf QueryWarningMessage(myChangeLoggedRow.RowError) Then
                    'There are only warnings, but the user wants to continue anyway.
                    Return SaveChanges(False)
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Without a caller transaction, this opens its own connection and saves inside a
        ''' transaction that is committed only when commit is True; otherwise that transaction is
        ''' disposed uncommitted. With a caller transaction, it saves only when commit is True and
        ''' never commits, leaving that to the caller. Any exception is shown to the user and
        ''' reported as False.
        ''' </summary>
        <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")>
        Protected Overridable Function SaveChanges(ByVal commit As Boolean) As Boolean
            Try
                Dim trans As IDbTransaction = Parent.GetFirstStep(Of IntroStep).Transaction
                If trans Is Nothing Then
                    Using conn As IDbConnection = DefaultObjects.DBFactory.CreateConnection
                        conn.Open()
                        Using myTrans As IDbTransaction = conn.BeginTransaction()
                            TargetAccessor.SaveData(myTrans, False)

                            If commit Then
                                myTrans.Commit()
                            End If
                        End Using
                    End Using
                ElseIf commit Then
                    TargetAccessor.SaveData(trans, False)
                End If
                Return True
            Catch ex As Exception
                DisplayErrorMessage(ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The final save called from DoWork. A failure, which has already been shown to the user,
        ''' becomes an exception, so DoWork stops before it would open the form.
        ''' </summary>
        Public Sub SaveChanges()
            If Not SaveChanges(True) Then
                Throw New InvalidOperationException("The changes could not be saved.")
            End If
        End Sub

        Public Overrides Function GetNextStep() As Wizards.WizardStepBase
            Return New FinishStep
        End Function

    End Class

    ''' <summary>
    ''' Undoing an insert shows the existing row read-only and deletes it on the final save.
    ''' </summary>
    Private Class UndoInsertStep
        Inherits UndoStepBase

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()
            FriendlyName = "Datensatz wieder löschen"
            If CanGoForward Then
                Description = "Bitte bestätigen Sie, dass Sie den angezeigten Datensatz wieder löschen möchten:"
            End If
        End Sub

        Protected Overrides ReadOnly Property ReadonlyRow() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides ReadOnly Property MarkChangedFields() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides Function GetChangeLoggedRow() As DataRow
            Dim intro = Parent.GetFirstStep(Of IntroStep)
            Return TargetAccessor.FindRow(intro.Transaction, intro.LoggedRowId)
        End Function

        ''' <summary>
        ''' The trial save does nothing, because nothing can be edited. The final save fetches the
        ''' row again, marks it deleted and saves it with commit.
        ''' </summary>
        Protected Overrides Function SaveChanges(ByVal commit As Boolean) As Boolean
            If commit Then
                'Delete the row.
                GetChangeLoggedRow.Delete()
                Return MyBase.SaveChanges(True)
            Else
                Return True
            End If
        End Function

    End Class

    ''' <summary>
    ''' Undoing an update lets the user edit the old values, and marks the fields that the log
    ''' recorded as changed.
    ''' </summary>
    Private Class UndoUpdateStep
        Inherits UndoStepBase

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()
            FriendlyName = "Feldänderungen rückgängig machen"
            If CanGoForward Then
                Description = "Bitte prüfen und ändern Sie ggf. die alten Feldinhalte, die in den geänderten " _
                              & "Datensatz zurück geschrieben werden sollen." & Environment.NewLine _
                              & Environment.NewLine & "Von der Änderung betroffene Felder sind mit • markiert:"
            End If
        End Sub

        Protected Overrides ReadOnly Property ReadonlyRow() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides ReadOnly Property MarkChangedFields() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides Function GetChangeLoggedRow() As DataRow
            Dim intro = Parent.GetFirstStep(Of IntroStep)
            Return TargetAccessor.FindRow(intro.Transaction, intro.LoggedRowId)
        End Function
    End Class

    ''' <summary>
    ''' Undoing a delete starts from a new row whose ID column holds the logged row id. The base
    ''' step then fills this row with the logged old values for the user to check.
    ''' </summary>
    Private Class UndoDeleteStep
        Inherits UndoStepBase

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()
            FriendlyName = "Datensatz wiederherstellen"
            If CanGoForward Then
                Description = " Bitte prüfen und ändern Sie ggf. die Werte, mit denen der gelöschte Datensatz " _
                              & "wiederhersgestellt werden soll:"
            End If
        End Sub

        Protected Overrides ReadOnly Property ReadonlyRow() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides ReadOnly Property MarkChangedFields() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides Function GetChangeLoggedRow() As DataRow
            Dim newRow As DataRow = TargetAccessor.AddNewRow
            newRow("ID") = Parent.GetFirstStep(Of IntroStep).LoggedRowId
            Return newRow
        End Function

    End Class

    ''' <summary>
    ''' The last step. Where it applies, it offers to open the affected row's form once the undo is
    ''' done.
    ''' </summary>
    Private Class FinishStep
        Inherits Wizards.FieldValuePairWizardStep

        Private myShowFormField As BooleanField

        Sub New()
            MyBase.New("Finish")
        End Sub

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()
            Me.FriendlyName = "Fertigstellen"
            Me.Description = "Wählen Sie 'Fertigstellen' um die Änderung wie angegeben rückgängig zu machen."
            ' The option is offered only if the row remains after the undo, which is not the case
            ' for an undone insert, and only if the logged table has a master form to show it in.
            If Parent.GetFirstStep(Of IntroStep).ChangeType <> RowChangeTypeFieldValue.Insert _
                AndAlso Parent.GetFirstStep(Of IntroStep).LoggedTable.MasterForm IsNot Nothing Then
                myShowFormField = New BooleanField("ShowForm", True)
                myShowFormField.FriendlyName = "Den betreffenden Datensatz danach anzeigen"
                Data.Add(myShowFormField)
            End If
            Me.CanFinish = True
        End Sub

        Public ReadOnly Property ShowForm() As Boolean
            Get
                ' False when the option was not offered; otherwise the checkbox value, with False
                ' passed as the fallback.
                Return myShowFormField IsNot Nothing AndAlso
                FieldValueTyped(Of Boolean)(myShowFormField, False)
            End Get
        End Property

    End Class

#End Region

    ''' <summary>
    ''' The caller's transaction, kept so that DoWork can decide whether the form may be opened.
    ''' </summary>
    Private myTransaction As IDbTransaction

    Sub New(ByVal transaction As IDbTransaction, ByVal rowChangeLogTable As RowChangeLogTable, ByVal rowChangeLogPrimaryKey As Guid)
        MyBase.New(New IntroStep(transaction, rowChangeLogTable, rowChangeLogPrimaryKey))
        myTransaction = transaction
    End Sub

    Protected Overrides Sub DoWork()
        ' GetFirstStep(Of UndoStepBase) finds whichever undo subclass was chosen. The form is
        ' opened only when there is no caller transaction, because with one the saved change is
        ' not committed here. It also needs an existing application completer and the option
        ' ticked by the user.
        GetFirstStep(Of UndoStepBase).SaveChanges()

        'Show original row.
        If myTransaction Is Nothing AndAlso
            ApplicationCompleter.DefaultApplicationCompleter IsNot Nothing AndAlso
            GetFirstStep(Of FinishStep).ShowForm Then
            With GetFirstStep(Of IntroStep)
                ApplicationCompleter.DefaultApplicationCompleter.ShowDatabaseForm(.LoggedTable.MasterForm, .LoggedRowId)
            End With
        End If
    End Sub

    Public Overrides ReadOnly Property Title() As String
        Get
            Return "Änderung rückgängig machen"
        End Get
    End Property

End Class

''' <summary>
''' Returns a new TControl for any step of type TWizardStep, including its subclasses, and Nothing
''' for every other step, so each factory serves one step type.
''' </summary>
Public Class WizardStepControlFactory(Of TWizardStep As Wizards.WizardStepBase, _
    TControl As {Control, IWizardStepControl, New})
    Inherits WizardStepControlFactoryBase

    Public Sub New()
    End Sub

    Overrides Function CreateControl(ByVal wizardStep As Wizards.WizardStepBase) As Control
        If TypeOf wizardStep Is TWizardStep Then
            Return New TControl
        Else
            Return Nothing
        End If
    End Function
End Class
