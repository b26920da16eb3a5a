' Defines the schema for a log header table and its nested detail table, and a Logger that writes
' nested log entries into them. Every LogTable constructor goes through Finish, which registers
' the table, adds its fields and a unique default index, and then builds the LogDetailTable, which
' registers itself the same way. A Logger inserts one header row when the first entry is written.
' Each later entry adds a detail row that takes the next value of a running sequence. LogStart and
' LogEnd push and pop a stack of open actions, so each row records its parent and level, and error
' and warning counts roll up from inner actions to outer ones and then to the header; every
' LogStart needs a matching LogEnd, or a Close.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.RowBasedBusinessRuleTypes

Namespace TableTypes

    Partial Public Class LogTable
        Inherits Table

        Public Const DefaultLogTableName As String = "Log"
        Public Const DefaultLogTableFriendlyName As String = "Protokoll"
        Public Const DefaultLogDetailTableName As String = "LogDetail"
        Public Const DefaultLogDetailTableFriendlyName As String = "Protokolldetail"

        ''' <summary>
        ''' Logger uses these column names to address row items directly. ErrorsFieldName and
        ''' WarningsFieldName are also used for the detail table's count columns, so the same names
        ''' address both tables.
        ''' </summary>
        Public Const CaptionFieldName As String = "Caption"
        Public Const DefaultCaptionFieldFriendlyName As String = "Bezeichnung"

        Public Const ErrorsFieldName As String = "Errors"
        Public Const DefaultErrorsFieldFriendlyName As String = "Fehler"

        Public Const WarningsFieldName As String = "Warnings"
        Public Const DefaultWarningsFieldFriendlyName As String = "Warnungen"

        Public Const ComputerFieldName As String = "Computer"

        ''' <summary>
        ''' Used as the Caption column's maximum length, and Logger truncates captions to this
        ''' length before inserting the header.
        ''' </summary>
        Public Const MaxCaptionLength As Int32 = 255

        Private myDetailTable As LogDetailTable
        ''' <summary>
        ''' Both of these stay Nothing unless a restriction was passed, and Logger checks the field
        ''' for Nothing before writing a restriction value.
        ''' </summary>
        Private myArbitraryRestriction As ArbitraryRestriction
        Private myArbitraryRestrictionField As ReferenceField

        ''' <summary>
        ''' Shared body of all constructors. The detail table is created last because its
        ''' constructor references this table as its parent and registers itself through this
        ''' table's Parent.
        ''' </summary>
        Private Sub Finish(ByVal definition As DatabaseDefinition, ByVal logTableFriendlyName As String, ByVal arbitraryRestriction As ArbitraryRestriction, ByVal package As UpdatePackage)
            If definition Is Nothing Then Throw New ArgumentNullException("definition")

            ManyRowsExpected = True
            FriendlyName = logTableFriendlyName

            ' With no package the table goes straight into the definition's Tables. With a package
            ' it is recorded as an AddTable action against definition.Parent instead, and the
            ' detail table follows the same choice.
            If package Is Nothing Then
                definition.Tables.Add(Me)
            Else
                package.UpdateActions.Add(New UpdateActions.AddTable(definition.Parent, Me))
            End If

            ' The restriction reference is added before the other fields so it can lead the
            ' default index below.
            If (Not arbitraryRestriction Is Nothing) Then
                myArbitraryRestriction = arbitraryRestriction
                myArbitraryRestrictionField = New ReferenceField(arbitraryRestriction.Table, False, ReferenceField.ReferenceType.OneToMany, True)
                Fields.Add(myArbitraryRestrictionField)
            End If

            ' Caption is required, from 1 to MaxCaptionLength characters.
            Fields.Add(New StringField(CaptionFieldName, False, 1, MaxCaptionLength)).FriendlyName = DefaultCaptionFieldFriendlyName

            ' The change tracker supplies the creation time and creation user fields used in the
            ' index below.
            Dim aChangeTracker As New ChangeTracker(Me, True, False)
            RowBasedBusinessRules.Add(aChangeTracker)

            ' Logger fills this with Environment.MachineName, and the column accepts 1 to 16
            ' characters.
            Fields.Add(New StringField(ComputerFieldName, False, 1, 16))

            ' Logger writes the run totals into these columns when the outermost open action ends.
            Fields.Add(New IntegerField(ErrorsFieldName, False, 0, Int32.MaxValue, 0)).FriendlyName = DefaultErrorsFieldFriendlyName
            Fields.Add(New IntegerField(WarningsFieldName, False, 0, Int32.MaxValue, 0)).FriendlyName = DefaultWarningsFieldFriendlyName

            ' Unique index on restriction (when present), creation time descending, creating user,
            ' computer and caption. Two headers with identical values in all of these would
            ' collide.
            With Indexes.Add()
                If (Not myArbitraryRestrictionField Is Nothing) Then .Fields.Add(myArbitraryRestrictionField)
                .Fields.Add(aChangeTracker.CreationTimeField, IndexField.IndexFieldOrdering.Descending)
                .Fields.Add(aChangeTracker.CreationUserField)
                .Fields.Add(ComputerFieldName)
                .Fields.Add(CaptionFieldName)
                .Unique = True
                .SetRowDescribing()
                .SetDefault()
            End With

            MaxUIOperations = Operations.SelectFromAllTables

            ' The same package is passed on, so both tables are registered in the same way.
            myDetailTable = New LogDetailTable(Me, package)
        End Sub

        Public Sub New()
            MyBase.New(DefaultLogTableName)
            Finish(DefaultObjects.ApplicationDescription.Database, DefaultLogTableFriendlyName, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' The package and restriction overloads reject Nothing rather than falling back to the
        ''' direct or unrestricted path; the parameterless overload covers that case.
        ''' </summary>
        Public Sub New(ByVal package As UpdatePackage)
            MyBase.New(DefaultLogTableName)
            If package Is Nothing Then Throw New ArgumentNullException("package")

            Finish(DefaultObjects.ApplicationDescription.Database, DefaultLogTableFriendlyName, Nothing, package)
        End Sub

        Public Sub New(ByVal arbitraryRestriction As ArbitraryRestriction)
            MyBase.New(DefaultLogTableName)
            If arbitraryRestriction Is Nothing Then Throw New ArgumentNullException("arbitraryRestrictionTable")

            Finish(DefaultObjects.ApplicationDescription.Database, DefaultLogTableFriendlyName, arbitraryRestriction, Nothing)
        End Sub

        Public Sub New(ByVal arbitraryRestriction As ArbitraryRestriction, ByVal package As UpdatePackage)
            MyBase.New(DefaultLogTableName)
            If package Is Nothing Then Throw New ArgumentNullException("package")
            If arbitraryRestriction Is Nothing Then Throw New ArgumentNullException("arbitraryRestrictionTable")

            Finish(DefaultObjects.ApplicationDescription.Database, DefaultLogTableFriendlyName, arbitraryRestriction, package)
        End Sub

        Public ReadOnly Property DetailTable() As LogDetailTable
            Get
                Return myDetailTable
            End Get
        End Property

        ''' <summary>
        ''' Scans the default database's tables and returns the single LogTable. It returns Nothing
        ''' when there is none and throws InvalidOperationException when there are two or more. The
        ''' nested LogDetailTable inherits Table, not LogTable, so it is not counted.
        ''' </summary>
        Public Shared Function FindDefaultInstance() As LogTable
            Dim aLogTable As LogTable = Nothing

            For Each aTable As Table In DefaultObjects.ApplicationDescription.Database.Tables
                If TypeOf aTable Is LogTable Then
                    If (aLogTable Is Nothing) Then
                        aLogTable = aTable
                    Else
                        Throw New InvalidOperationException("Es existieren mehrere LogTables in der Datenbank.")
                    End If
                End If
            Next

            Return aLogTable
        End Function

        ''' <summary>
        ''' Grants insert and update on both tables. Logger inserts header and detail rows and later
        ''' updates them in LogEnd, where it writes end times and counts.
        ''' </summary>
        Public Sub GrantLogging(ByVal role As Role)
            AddEditView().Permissions.Grant(role, Operations.InsertIntoFirstTable Or Operations.UpdateFirstTable)
            DetailTable.AddEditView().Permissions.Grant(role, Operations.InsertIntoFirstTable Or Operations.UpdateFirstTable)
        End Sub

        Public Sub GrantReading(ByVal role As Role)
            AddEditView().Permissions.Grant(role, Operations.SelectFromAllTables)
            DetailTable.AddEditView().Permissions.Grant(role, Operations.SelectFromAllTables)
        End Sub

        Public Overrides ReadOnly Property IsInfrastructureTable() As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property ArbitraryRestriction() As ArbitraryRestriction
            Get
                Return myArbitraryRestriction
            End Get
        End Property

        Public ReadOnly Property ArbitraryRestrictionField() As ReferenceField
            Get
                Return myArbitraryRestrictionField
            End Get
        End Property

#Region "Logger Class"

        Public Class Logger
            Implements IDisposable

            ''' <summary>
            ''' A value type kept boxed in a non-generic Stack. Peek and Pop return copies, so
            ''' Logger changes counts by popping, editing and pushing back; editing a peeked copy
            ''' would be lost.
            ''' </summary>
            Private Structure StackEntry
                Public ParentRow As DataRow
                Public Errors As Int32
                Public Warnings As Int32
                Public Sequence As Int32
            End Structure

            Private myLogTable As LogTable
            Private myLogAccessor As DataAccessor
            Private myLogDetailAccessor As DataAccessor

            ''' <summary>
            ''' Open actions, innermost on top. The stack depth is the Level written on each new
            ''' row.
            ''' </summary>
            Private myLevelStack As New Stack
            ''' <summary>
            ''' Guid.Empty means no header row has been inserted yet; AddRow creates it on first
            ''' use.
            ''' </summary>
            Private myLogKey As Guid = Guid.Empty
            Private myCaption As String
            ''' <summary>
            ''' Sequence of the next detail row. It starts at 0 and increases by one for every row
            ''' of any entry type.
            ''' </summary>
            Private mySequence As Int32

            ''' <summary>
            ''' Totals for the whole log, counted even when no action is open.
            ''' </summary>
            Private myTotalErrors As Int32
            Private myTotalWarnings As Int32

            Private isDisposed As Boolean

            ''' <summary>
            ''' Acts only on explicit disposal. The flag is set before Close, so a repeated Dispose
            ''' does not close again.
            ''' </summary>
            Private Sub Dispose(ByVal disposing As Boolean)
                If (disposing And Not Me.isDisposed) Then
                    Me.isDisposed = True
                    Close()
                End If
            End Sub

            ''' <summary>
            ''' Cuts to the first maxLength characters. For example, a 300-character caption keeps
            ''' its first 255. Callers pass only strings already checked to be non-empty.
            ''' </summary>
            Private Function Truncate(ByVal s As String, ByVal maxLength As Int32) As String
                If s.Length > maxLength Then
                    Return s.Substring(0, maxLength)
                End If

                Return s
            End Function

            ''' <summary>
            ''' Builds one detail row and leaves saving to the caller. On the first call it first
            ''' inserts the header with the restriction value, truncated caption and machine name,
            ''' reads its ID and saves it at once, so detail rows can reference an existing header.
            ''' The returned row lets LogStart keep the action row for LogEnd to update.
            ''' </summary>
            Private Function AddRow(ByVal message As String, ByVal entryTypeValue As Int32, ByVal incrementErrors As Boolean, ByVal incrementWarnings As Boolean) As DataRow
                ' An empty message is rejected too, with ArgumentNullException.
                If message Is Nothing OrElse message.Length = 0 Then Throw New ArgumentNullException("entry")

                If myLogKey.Equals(Guid.Empty) Then
                    With myLogAccessor.AddNewRow()
                        If Not myLogTable.ArbitraryRestrictionField Is Nothing Then .Item(myLogTable.ArbitraryRestrictionField.Name) = myLogTable.ArbitraryRestriction.Value
                        .Item(CaptionFieldName) = Truncate(myCaption, MaxCaptionLength)
                        .Item(ComputerFieldName) = Environment.MachineName
                        ' The key is read before SaveData, so this relies on AddNewRow having
                        ' filled ID already.
                        myLogKey = .Item("ID")
                    End With
                    myLogAccessor.SaveData(True)
                End If

                Dim aRow As DataRow = myLogDetailAccessor.AddNewRow

                With myLogTable.DetailTable
                    aRow.Item(.LogField.Name) = myLogKey
                    aRow.Item(.SequenceField.Name) = mySequence
                    aRow.Item(.StartTimeField.Name) = Now()
                    aRow.Item(.EndTimeField.Name) = DBNull.Value

                    ' Trace: LogStart("A") writes sequence 0, level 0 and a null parent, then
                    ' pushes Sequence 0. LogMessage gives sequence 1, level 1 and parent 0.
                    ' LogStart("C") gives 2, level 1 and parent 0, then pushes. LogError gives 3,
                    ' level 2 and parent 2.
                    If myLevelStack.Count = 0 Then
                        aRow.Item(.ParentSequenceField.Name) = DBNull.Value
                    Else
                        aRow.Item(.ParentSequenceField.Name) = CType(myLevelStack.Peek, StackEntry).Sequence
                    End If

                    aRow.Item(.LevelField.Name) = myLevelStack.Count
                    aRow.Item(.EntryTypeField.Name) = entryTypeValue
                    aRow.Item(.MessageField.Name) = Truncate(message, .MessageField.MaxLength)
                End With

                ' Only the innermost open action is counted here. Outer actions receive the count
                ' when LogEnd rolls it up, so nothing is counted twice.
                If incrementErrors Or incrementWarnings Then
                    If myLevelStack.Count > 0 Then
                        Dim aParentEntry As StackEntry = CType(myLevelStack.Pop, StackEntry)
                        If incrementErrors Then aParentEntry.Errors += 1
                        If incrementWarnings Then aParentEntry.Warnings += 1
                        myLevelStack.Push(aParentEntry)
                    End If

                    If incrementErrors Then myTotalErrors += 1
                    If incrementWarnings Then myTotalWarnings += 1
                End If

                mySequence += 1

                Return aRow
            End Function

            Public Sub New(ByVal caption As String)
                If caption Is Nothing OrElse caption.Length = 0 Then Throw New ArgumentNullException("caption")

                ' If no LogTable is registered, FindDefaultInstance returns Nothing and reading
                ' DetailTable below throws NullReferenceException.
                myLogTable = LogTable.FindDefaultInstance

                myCaption = caption
                myLogAccessor = New DataAccessor(myLogTable)
                myLogDetailAccessor = New DataAccessor(myLogTable.DetailTable)
            End Sub

            Public Sub New(ByVal logTable As LogTable, ByVal caption As String)
                If logTable Is Nothing Then Throw New ArgumentNullException("logTable")
                If caption Is Nothing OrElse caption.Length = 0 Then Throw New ArgumentNullException("caption")

                myLogTable = logTable

                myCaption = caption
                myLogAccessor = New DataAccessor(myLogTable)
                myLogDetailAccessor = New DataAccessor(myLogTable.DetailTable)
            End Sub

            ''' <summary>
            ''' Sequence is captured before AddRow increments it, so the stack entry carries the
            ''' action row's own sequence, which child rows then record as their Parent. Every
            ''' writing method locks the same detail accessor, which serializes concurrent calls on
            ''' one Logger.
            ''' </summary>
            Public Sub LogStart(ByVal message As String)
                SyncLock myLogDetailAccessor
                    Dim aStackEntry As StackEntry

                    aStackEntry.Errors = 0
                    aStackEntry.Warnings = 0
                    aStackEntry.Sequence = mySequence
                    aStackEntry.ParentRow = AddRow(message, myLogTable.DetailTable.ActionEntryTypeValue, False, False)

                    myLevelStack.Push(aStackEntry)

                    myLogDetailAccessor.SaveData(True)
                End SyncLock
            End Sub

            Public Sub LogMessage(ByVal message As String)
                SyncLock myLogDetailAccessor
                    AddRow(message, myLogTable.DetailTable.MessageEntryTypeValue, False, False)
                    myLogDetailAccessor.SaveData(True)
                End SyncLock
            End Sub

            ''' <summary>
            ''' The format overloads only format and delegate, so locking and saving happen in the
            ''' string overload.
            ''' </summary>
            Public Sub LogMessage(ByVal format As String, ByVal ParamArray values As Object())
                LogMessage(String.Format(format, values))
            End Sub

            ''' <summary>
            ''' Ends the innermost action: it stamps the end time and the action's counts on its row
            ''' and saves. If no action is left open, it writes the totals to the header. Otherwise
            ''' it adds the counts to the enclosing action, so an inner action with 2 errors lifts a
            ''' parent that had 1 direct error to 3. Calling it with no open action does nothing.
            ''' </summary>
            Public Sub LogEnd()
                SyncLock myLogDetailAccessor
                    If myLevelStack.Count > 0 Then
                        Dim aStackEntry As StackEntry = CType(myLevelStack.Pop, StackEntry)

                        aStackEntry.ParentRow.Item(myLogTable.DetailTable.EndTimeField.Name) = Now()
                        aStackEntry.ParentRow.Item(ErrorsFieldName) = aStackEntry.Errors
                        aStackEntry.ParentRow.Item(WarningsFieldName) = aStackEntry.Warnings

                        myLogDetailAccessor.SaveData(True)

                        If myLevelStack.Count = 0 Then
                            ' Row 0 is the header that AddRow inserted through this accessor. If
                            ' another top-level action runs later, the header is overwritten with
                            ' the updated cumulative totals.
                            With myLogAccessor.Data.Tables(0).Rows(0)
                                .Item(ErrorsFieldName) = myTotalErrors
                                .Item(WarningsFieldName) = myTotalWarnings
                            End With

                            myLogAccessor.SaveData(True)
                        Else
                            Dim aParentEntry As StackEntry = CType(myLevelStack.Pop, StackEntry)
                            aParentEntry.Errors += aStackEntry.Errors
                            aParentEntry.Warnings += aStackEntry.Warnings
                            myLevelStack.Push(aParentEntry)
                        End If
                    End If
                End SyncLock
            End Sub

            Public Sub LogError(ByVal message As String)
                SyncLock myLogDetailAccessor
                    AddRow(message, myLogTable.DetailTable.ErrorEntryTypeValue, True, False)
                    myLogDetailAccessor.SaveData(True)
                End SyncLock
            End Sub

            Public Sub LogError(ByVal format As String, ByVal ParamArray values As Object())
                LogError(String.Format(format, values))
            End Sub

            ''' <summary>
            ''' Only ex.Message is logged, and an exception with an empty message throws
            ''' ArgumentNullException.
            ''' </summary>
            Public Sub LogError(ByVal ex As Exception)
                LogError(ex.Message)
            End Sub

            Public Sub LogWarning(ByVal message As String)
                SyncLock myLogDetailAccessor
                    AddRow(message, myLogTable.DetailTable.WarningEntryTypeValue, False, True)
                    myLogDetailAccessor.SaveData(True)
                End SyncLock
            End Sub

            Public Sub LogWarning(ByVal format As String, ByVal ParamArray values As Object())
                LogWarning(String.Format(format, values))
            End Sub

            Public Sub LogWarning(ByVal ex As Exception)
                LogWarning(ex.Message)
            End Sub

            Public ReadOnly Property TotalErrors() As Int32
                Get
                    Return myTotalErrors
                End Get
            End Property

            Public ReadOnly Property TotalWarnings() As Int32
                Get
                    Return myTotalWarnings
                End Get
            End Property

            ''' <summary>
            ''' The innermost open action's count includes the counts of inner actions that have
            ''' already ended. When no action is open, the run total is returned.
            ''' </summary>
            Public ReadOnly Property CurrentActionErrors() As Int32
                Get
                    If myLevelStack.Count = 0 Then
                        Return myTotalErrors
                    End If

                    Return CType(myLevelStack.Peek, StackEntry).Errors
                End Get
            End Property

            Public ReadOnly Property CurrentActionWarnings() As Int32
                Get
                    If myLevelStack.Count = 0 Then
                        Return myTotalWarnings
                    End If

                    Return CType(myLevelStack.Peek, StackEntry).Warnings
                End Get
            End Property

            ''' <summary>
            ''' Ends open actions innermost first, so every count reaches the header. Entries logged
            ''' outside any action still count in the totals, but the header receives them only at
            ''' an outermost LogEnd.
            ''' </summary>
            Public Sub Close()
                While myLevelStack.Count <> 0
                    LogEnd()
                End While
            End Sub

            Public Sub Dispose() Implements System.IDisposable.Dispose
                Dispose(True)
                System.GC.SuppressFinalize(Me)
            End Sub

        End Class

#End Region

        Partial Public Class LogDetailTable
            Inherits Table

            ''' <summary>
            ''' Upper bound of the Message column. AddRow truncates messages to
            ''' MessageField.MaxLength.
            ''' </summary>
            Public Const MaxEntryLength As Int32 = 4000

            ''' <summary>
            ''' Values handed out by the enumeration field's AddItem in the constructor. Logger
            ''' writes them into EntryType.
            ''' </summary>
            Private myActionEntryType As Int32
            Private myMessageEntryType As Int32
            Private myErrorEntryType As Int32
            Private myWarningEntryType As Int32
            Private myLogField As ReferenceField
            Private mySequenceField As IntegerField
            Private myStartTimeField As DateTimeField
            Private myEndTimeField As DateTimeField
            Private myParentSequenceField As IntegerField
            Private myLevelField As IntegerField
            Private myEntryTypeField As EnumerationField
            Private myMessageField As StringField
            Private myErrorsField As IntegerField
            Private myWarningsField As IntegerField

            ''' <summary>
            ''' Registers itself the same way Finish registered the parent: directly in the parent's
            ''' Parent.Tables, or as an AddTable action against Parent.Parent when a package is
            ''' given.
            ''' </summary>
            Friend Sub New(ByVal parentTable As LogTable, ByVal package As UpdatePackage)
                MyBase.New(DefaultLogDetailTableName)

                If package Is Nothing Then
                    parentTable.Parent.Tables.Add(Me)
                Else
                    package.UpdateActions.Add(New UpdateActions.AddTable(parentTable.Parent.Parent, Me))
                End If

                FriendlyName = DefaultLogDetailTableFriendlyName

                ManyRowsExpected = True

                myLogField = New ReferenceField(parentTable, False, ReferenceField.ReferenceType.OneToMany, True)
                Fields.Add(myLogField)

                mySequenceField = New RowSequenceField("Sequence")
                Fields.Add(mySequenceField).FriendlyName = "Reihenfolge"

                myStartTimeField = New DateTimeField("StartTime", False, DateTimeField.DateTimeUsage.DateAndTime)
                Fields.Add(myStartTimeField).FriendlyName = "Start"

                ' Nullable because AddRow writes DBNull. Only LogEnd fills it, and only on action
                ' rows, so messages, errors and warnings keep a null end time.
                myEndTimeField = New DateTimeField("EndTime", True, DateTimeField.DateTimeUsage.DateAndTime)
                Fields.Add(myEndTimeField).FriendlyName = "Ende"

                ' Null for top-level rows. Otherwise it holds the Sequence of the enclosing action
                ' row.
                myParentSequenceField = New IntegerField("Parent", True, 0, Int32.MaxValue)
                Fields.Add(myParentSequenceField).FriendlyName = "Vorgangsnummer"

                myLevelField = New IntegerField("Level", False, 0, Int32.MaxValue)
                Fields.Add(myLevelField).FriendlyName = "Ebene"

                myEntryTypeField = New EnumerationField("EntryType", False)
                With myEntryTypeField
                    .FriendlyName = "Eintragstyp"
                    myActionEntryType = .AddItem("Action", "Vorgang").Value
                    myMessageEntryType = .AddItem("Message", "Nachricht").Value
                    myErrorEntryType = .AddItem("Error", "Fehlermeldung").Value
                    myWarningEntryType = .AddItem("Warning", "Warnung").Value
                End With

                Fields.Add(myEntryTypeField).FriendlyName = "Eintragstyp"

                myMessageField = New StringField("Message", False, 1, MaxEntryLength)
                Fields.Add(myMessageField).FriendlyName = "Nachricht"

                ' Nullable because only action rows get counts, written by LogEnd.
                myErrorsField = New IntegerField(ErrorsFieldName, True, 0, Int32.MaxValue)
                Fields.Add(myErrorsField).FriendlyName = DefaultErrorsFieldFriendlyName

                myWarningsField = New IntegerField(WarningsFieldName, True, 0, Int32.MaxValue)
                Fields.Add(myWarningsField).FriendlyName = DefaultWarningsFieldFriendlyName

                ' Within one header, each Logger write takes a new sequence, so log and sequence
                ' already differ per row.
                With Indexes.Add()
                    .Fields.Add(myLogField)
                    .Fields.Add(mySequenceField)
                    .Fields.Add(myStartTimeField)
                    .Fields.Add(myEntryTypeField)
                    .Unique = True
                    .SetDefault()
                    .SetRowDescribing()
                End With

                MaxUIOperations = Operations.SelectFromAllTables
            End Sub

            Public ReadOnly Property LogField() As ReferenceField
                Get
                    Return myLogField
                End Get
            End Property

            Public ReadOnly Property SequenceField() As IntegerField
                Get
                    Return mySequenceField
                End Get
            End Property

            Public ReadOnly Property StartTimeField() As DateTimeField
                Get
                    Return myStartTimeField
                End Get
            End Property

            Public ReadOnly Property EndTimeField() As DateTimeField
                Get
                    Return myEndTimeField
                End Get
            End Property

            Public ReadOnly Property ParentSequenceField() As IntegerField
                Get
                    Return myParentSequenceField
                End Get
            End Property

            Public ReadOnly Property LevelField() As IntegerField
                Get
                    Return myLevelField
                End Get
            End Property

            Public ReadOnly Property EntryTypeField() As EnumerationField
                Get
                    Return myEntryTypeField
                End Get
            End Property

            Public ReadOnly Property MessageField() As StringField
                Get
                    Return myMessageField
                End Get
            End Property

            Public ReadOnly Property ErrorsField() As IntegerField
                Get
                    Return myErrorsField
                End Get
            End Property

            Public ReadOnly Property WarningsField() As IntegerField
                Get
                    Return myWarningsField
                End Get
            End Property

            Public ReadOnly Property ActionEntryTypeValue() As Int32
                Get
                    Return myActionEntryType
                End Get
            End Property

            Public ReadOnly Property MessageEntryTypeValue() As Int32
                Get
                    Return myMessageEntryType
                End Get
            End Property

            Public ReadOnly Property ErrorEntryTypeValue() As Int32
                Get
                    Return myErrorEntryType
                End Get
            End Property

            Public ReadOnly Property WarningEntryTypeValue() As Int32
                Get
                    Return myWarningEntryType
                End Get
            End Property

            Public Overrides ReadOnly Property IsInfrastructureTable() As Boolean
                Get
                    Return True
                End Get
            End Property

        End Class

    End Class

End Namespace
