' Builds schema-migration actions for the catalog: each class checks its arguments in the
' constructor and queues an ordered list of sub actions on the base class's SubActions, mixing
' model changes (new tables, fields, indexes, nullability, removals) with DirectSql statements
' that copy the existing data. New rows are keyed by existing primary keys or by fresh GUIDs, so
' the UPDATE statements that follow can match old and new references without lookups. Several
' classes follow the same order: add the new structure as nullable, copy data, move indexes, make
' it non-nullable where the old field was, then drop the old field.
' ChangeReferenceCascadingDeletes instead builds one ALTER TABLE script, and
' AddEnumerationFieldEntry only adds an entry to the field model.
Imports System.Diagnostics.CodeAnalysis
Imports System.Globalization
Imports MiraRex.ApplicationCreator.SqlServer
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.TableTypes
Imports MiraRex.Utilities
Imports MiraRex.Utilities.Patterns
Imports MiraRex.Utilities.TypeUtils

Namespace UpdateActions


#Region "Abstract Classes"

#End Region

#Region "Concrete Classes"

#Region "Tables"

#Region "Table hierarchy"

    ''' <summary>
    ''' Inserts, in parallel to an existing ReferenceField pointing to a table which is a detail (of a detail ...) of a bigger detail-of-master cascade, another ReferenceField to a Table which also is a detail (of a detail ...) of the same bigger detail-of-master cascade, but with new rows generated from the old cascade.
    ''' </summary>
    ''' <remarks>Example: to change Customer.UsesGeneralTerms human customers only to Person.UsesGeneralTerms (where a Customer is a Person and not every Person is a Customer), first define that on Person.UsesGeneralTerms add, and then change Customer.UsesGeneralTerms to a type conversion, if necessary in multiple steps or with manual editing of the update steps.</remarks>
    Partial Public Class RelocateTableInTableHierarchy : Inherits RecursiveUpdateActionBase

        ''' <summary>
        ''' Queues the whole relocation: fill the table of insertedReference from the rows of
        ''' referenceToChange's table, add a new reference to that table next to referenceToChange,
        ''' point it at the new rows, move indexes onto it, then drop referenceToChange.
        ''' </summary>
        Private Sub Apply(ByVal insertedReference As ReferenceField, ByVal referenceToChange As ReferenceField, ByVal behaviour As InsertBehavior, ByVal commandTimeoutSeconds As Integer, ByVal presetValues As TableBoundFieldValuePairCollection)
            If insertedReference Is Nothing Then Throw New ArgumentNullException("insertedReference")
            ' Both tables must share the same DatabaseDefinition, be different tables and
            ' reference the same MasterTable, because the new rows reuse keys taken from the old
            ' cascade.
            If referenceToChange.Parent.Parent IsNot insertedReference.Parent.Parent _
             Then Throw New ArgumentException(String.Format("Tables {0} and {1} must belong to the same DatabaseDefinition.", _
                 referenceToChange.Parent.Name, insertedReference.Parent.Name))
            If referenceToChange.Parent Is insertedReference.Parent Then Throw New ArgumentException("referenceInTableToMove must not belong to the same table as referenceInTableToMoveUnder.")
            If referenceToChange.MasterTable IsNot insertedReference.MasterTable Then Throw New ArgumentException("referenceInTableToMove must have the same MasterTable as referenceInTableToMoveUnder.")
            If presetValues Is Nothing Then Throw New ArgumentNullException("presetValues")
            ' Preset values fill extra columns of every inserted row and so must be bound to the
            ' table receiving the INSERT.
            If presetValues.Table IsNot insertedReference.Parent Then Throw New ArgumentException("presetValues must refer to insertedReference' parent table.")

            ' Two parallel lists, each item prefixed with ", ": column names go after the fixed
            ' columns of the INSERT, literal values after the fixed columns of the SELECT; an
            ' empty preset collection leaves both empty and the statements keep only the two fixed
            ' columns.
            Dim presetValuesToInsert As New Text.StringBuilder
            Dim presetValuesForInsert As New Text.StringBuilder
            For Each presetValue As FieldValuePair In presetValues
                presetValuesToInsert.Append(", ")
                presetValuesToInsert.Append(presetValue.Field.Name)
                presetValuesForInsert.Append(", ")
                ' DBNull becomes the literal NULL for any field; any other value needs a
                ' DefaultableField to format it as a SQL Server literal, otherwise an exception is
                ' thrown.
                If Convert.IsDBNull(presetValue.Value) Then
                    presetValuesForInsert.Append("NULL")
                ElseIf TypeOf presetValue.Field Is DefaultableField Then
                    presetValuesForInsert.Append(CType(presetValue.Field, DefaultableField).FormatValueForSqlServer(presetValue.Value))
                Else : Throw New ArgumentNullException(String.Format("Field {0} cannot have a non-NULL preset value because it is not a DefaultableField.", presetValue.Field.Name))
                End If
            Next

            Select Case behaviour
                ' One new row per non-null detail row, reusing the detail row's primary key as its
                ' own and copying the old reference value into insertedReference; e.g. detail rows
                ' A and B both pointing to master M give two new rows with keys A and B, each
                ' referencing M.
                Case InsertBehavior.OneRowForEachDetailRow
                    SubActions.Add(New DirectSql(insertedReference.Parent.Parent.Parent, _
                        String.Format("INSERT INTO {0}({1}, {2}{3}) SELECT {4}, {5}{6} FROM {7} WHERE {5} IS NOT NULL;", _
                            SqlScriptCreator.GetNativeTableName(insertedReference.Parent), _
                            Database.DefaultPrimaryKeyName, _
                            insertedReference.Name, presetValuesToInsert, _
                            Database.DefaultPrimaryKeyName, _
                            referenceToChange.Name, presetValuesForInsert, _
                            SqlScriptCreator.GetNativeTableName(referenceToChange.Parent))))
                ' One new row per distinct referenced master row, using the master's key both as
                ' primary key and as insertedReference value; detail rows A and B pointing to M
                ' give a single new row with key M referencing M.
                Case InsertBehavior.OneRowForEachDistinctMasterRow
                    SubActions.Add(New DirectSql(insertedReference.Parent.Parent.Parent, _
                        String.Format("INSERT INTO {0}({1}, {2}{3}) SELECT DISTINCT {4}, {4}{5} FROM {6} WHERE {4} IS NOT NULL;", _
                            SqlScriptCreator.GetNativeTableName(insertedReference.Parent), _
                            Database.DefaultPrimaryKeyName, _
                            insertedReference.Name, presetValuesToInsert, _
                            referenceToChange.Name, presetValuesForInsert, _
                            SqlScriptCreator.GetNativeTableName(referenceToChange.Parent))))
            End Select

            ' The new reference points at the table of insertedReference and starts nullable, so
            ' it can be added before the data is filled in.
            Dim detailTableOldRefField As ReferenceField = New ReferenceField(insertedReference.Parent, True, referenceToChange.Type, referenceToChange.CascadeDeletes)
            ' The new field is added to the table of referenceToChange, alongside the field it
            ' replaces.
            SubActions.Add(New AddField(referenceToChange, detailTableOldRefField))
            Select Case behaviour
                ' The new rows were keyed by the detail rows' own keys, so each detail row's new
                ' reference is its own primary key; rows with a NULL old reference got no new row
                ' and stay NULL.
                Case InsertBehavior.OneRowForEachDetailRow
                    SubActions.Add(New DirectSql(insertedReference.Parent.Parent.Parent, _
                        String.Format("UPDATE {0} SET {1} = {2} WHERE {3} IS NOT NULL", _
                            SqlScriptCreator.GetNativeTableName(referenceToChange.Parent), _
                            detailTableOldRefField.Name, _
                            Database.DefaultPrimaryKeyName, referenceToChange.Name)))
                ' The new rows were keyed by the master keys, so the new reference takes the old
                ' reference value unchanged.
                Case InsertBehavior.OneRowForEachDistinctMasterRow
                    SubActions.Add(New DirectSql(insertedReference.Parent.Parent.Parent, _
                        String.Format("UPDATE {0} SET {1} = {2} WHERE {2} IS NOT NULL", _
                            SqlScriptCreator.GetNativeTableName(referenceToChange.Parent), _
                            detailTableOldRefField.Name, referenceToChange.Name)))
            End Select
            ' Each pass replaces at most the first index that still contains referenceToChange and
            ' then leaves the For Each, since the replacement changes the index collection; the Do
            ' loop ends only after a full pass finds no such index.
            Dim validIndexFound As Boolean
            Do
                validIndexFound = True
                For Each existingIndex As Index In referenceToChange.Parent.Indexes
                    If existingIndex.Contains(referenceToChange) Then
                        ' The copy keeps every column and its ordering, swapping only
                        ' referenceToChange for the new reference, and keeps the Unique flag.
                        Dim newIndex As New Index(referenceToChange.Parent)
                        For Each indexEntry As IndexField In existingIndex.Fields
                            Dim fieldToInsert As Field
                            If indexEntry.Field Is referenceToChange Then
                                fieldToInsert = detailTableOldRefField
                            Else : fieldToInsert = indexEntry.Field
                            End If
                            newIndex.Fields.Add(fieldToInsert, indexEntry.Ordering)
                        Next
                        newIndex.Unique = existingIndex.Unique
                        SubActions.Add(New ReplaceIndex(existingIndex, newIndex, commandTimeoutSeconds, True))
                        validIndexFound = False
                        Exit For
                    End If
                Next
            Loop Until validIndexFound

            ' Non-nullability is applied only after the UPDATE has filled every row that had a
            ' value, matching the old field's nullability.
            If Not referenceToChange.IsNullable Then
                SubActions.Add(New ChangeFieldNullability(detailTableOldRefField, False))
            End If
            ' The old field is removed last, after its data and indexes have been carried over.
            SubActions.Add(New RemoveField(referenceToChange))

            detailTableOldRefField.Parent.ResetViews()
        End Sub

        ''' <summary>
        ''' Without preset values an empty collection bound to the table of insertedReference is
        ''' passed, so only the key and reference columns are inserted.
        ''' </summary>
        Public Sub New(ByVal insertedReference As ReferenceField, ByVal referenceToChange As ReferenceField, ByVal behavior As InsertBehavior, ByVal commandTimeoutSeconds As Integer)
            MyBase.New(referenceToChange.Parent.Parent.Parent)
            Apply(insertedReference, referenceToChange, behavior, commandTimeoutSeconds, New TableBoundFieldValuePairCollection(insertedReference.Parent))
        End Sub

        ''' <summary>
        ''' Same as the other constructor, but with preset values written into each inserted row;
        ''' the collection must be bound to the table of insertedReference.
        ''' </summary>
        Public Sub New(ByVal insertedReference As ReferenceField, ByVal referenceToChange As ReferenceField, ByVal behavior As InsertBehavior, ByVal commandTimeoutSeconds As Integer, ByVal presetValues As TableBoundFieldValuePairCollection)
            MyBase.New(referenceToChange.Parent.Parent.Parent)
            Apply(insertedReference, referenceToChange, behavior, commandTimeoutSeconds, presetValues)
        End Sub

    End Class


#End Region


    ''' <summary>
    ''' Recursive ALTER TABLE actions (only those) to replace an EnumerationField into a Reference to a new, simple CaptionTable.
    ''' </summary>
    ''' <remarks>Deletes superfluous single-field indexes over the passed field from its Parent table, but not multi-field indexes.</remarks>
    Partial Public Class MigrateEnumerationFieldIntoNewCaptionTable : Inherits RecursiveUpdateActionBase

        Public ReadOnly Property NewTable() As CaptionTable
            Get
                Return myNewTable
            End Get
        End Property
        ''' <summary>
        ''' Comes from the table created in Check, which the constructor always runs.
        ''' </summary>
        Public ReadOnly Property NewCaptionField() As StringField
            Get
                Return myNewTable.CaptionField
            End Get
        End Property

        Public ReadOnly Property ReplacingReference() As ReferenceField
            Get
                Return myReplacingReference
            End Get
        End Property

        ''' <summary>
        ''' Queues, in order: creation of the caption table, one row per enumeration entry, a new
        ''' reference field, per-entry updates that map old values to the new rows, index migration,
        ''' nullability, and removal of the enumeration field.
        ''' </summary>
        Private Sub Check(ByVal field As EnumerationField, ByVal newTableName As String, ByVal newTableFriendlyName As String, ByVal captionFieldMaxLength As Integer, ByVal cascadeDeletes As Boolean, ByVal copyPermissions As Boolean, ByVal commandTimeoutSeconds As Integer)
            If field Is Nothing Then Throw New ArgumentNullException("field")
            If String.IsNullOrEmpty(newTableName) Then Throw New ArgumentNullException("newTableName")
            If captionFieldMaxLength < 1 Then Throw New ArgumentOutOfRangeException("captionFieldMaxLength")

            ' The caption column must hold every entry's FriendlyName; with entries "Red" and
            ' "Yellow" the longest is 6, so a captionFieldMaxLength of 5 is rejected.
            Dim longestEntryFriendlyName As Integer
            For Each entry As EnumerationField.Entry In field.Entries
                If entry.FriendlyName.Length > longestEntryFriendlyName Then longestEntryFriendlyName = entry.FriendlyName.Length
            Next
            If captionFieldMaxLength < longestEntryFriendlyName _
             Then Throw New ArgumentOutOfRangeException("captionFieldMaxLength", "captionFieldMaxLength must be at least as long as the longest entry FriendlyName.")

            ' Stored on the action itself as well as on the individual sub actions below.
            Me.CommandTimeoutSeconds = commandTimeoutSeconds

            ' An empty or null newTableFriendlyName leaves the friendly name the CaptionTable gets
            ' by default.
            myNewTable = New CaptionTable(newTableName)
            myNewTable.CaptionField.MaxLength = captionFieldMaxLength
            If Not String.IsNullOrEmpty(newTableFriendlyName) Then myNewTable.FriendlyName = newTableFriendlyName
            SubActions.Add(New AddTable(field.Parent.Parent.Parent, myNewTable))
            ' Permissions are copied from the edit view of the field's table into a new edit view
            ' of the caption table, only when asked.
            If copyPermissions Then field.Parent.EditView.Permissions.CopyPermissionsTo(myNewTable.AddEditView().Permissions, False)
            ' Maps each entry's integer Value to the GUID key of its caption row, so the UPDATE
            ' loop below can write matching keys; a duplicate Value would make Dictionary.Add
            ' throw.
            Dim newPrimaryKeys As New Dictionary(Of Integer, Guid)
            For Each entry As EnumerationField.Entry In field.Entries
                Dim nextPrimaryKey As Guid = System.Guid.NewGuid()
                newPrimaryKeys.Add(entry.Value, nextPrimaryKey)
                SubActions.Add(New DirectSql( _
                    field.Parent.Parent.Parent, _
                    String.Format(CultureInfo.InvariantCulture, "INSERT INTO {0}({1}, {2}) VALUES({3}, {4});", _
                        SqlScriptCreator.GetNativeTableName(myNewTable), _
                        Database.DefaultPrimaryKeyName, _
                        myNewTable.CaptionField.Name, _
                        DirectCast(myNewTable.PrimaryKeyField, GuidField).FormatValueForSqlServer(nextPrimaryKey), _
                        myNewTable.CaptionField.FormatValueForSqlServer(entry.FriendlyName))))
            Next
            ' When the enumeration field carries the same name as the new table, it is renamed
            ' with a "TempRenamed" suffix before the reference to that table is added.
            If field.Name = newTableName Then
                SubActions.Add(New RenameField(field, field.Name & "TempRenamed"))
            End If
            ' The reference starts nullable so it can be added to a table that already has rows.
            myReplacingReference = New ReferenceField(myNewTable, True, ReferenceField.ReferenceType.OneToMany, cascadeDeletes)
            SubActions.Add(New AddField(field, myReplacingReference)).CommandTimeoutSeconds = commandTimeoutSeconds

            ' One UPDATE per entry writes the GUID of its caption row into every row holding that
            ' Value; e.g. Value 2 mapped to GUID g sets the reference to g where the field equals
            ' 2, and rows whose value matches no entry keep a NULL reference.
            For Each fieldEntry As EnumerationField.Entry In field.Entries
                SubActions.Add(New DirectSql( _
                    field.Parent.Parent.Parent, _
                    String.Format(CultureInfo.InvariantCulture, "UPDATE {0} SET {1} = {2} WHERE {3} = {4};", _
                        SqlScriptCreator.GetNativeTableName(field.Parent), myReplacingReference.Name, _
                        DirectCast(myNewTable.PrimaryKeyField, GuidField).FormatValueForSqlServer(newPrimaryKeys.Item(fieldEntry.Value)), _
                        field.Name, fieldEntry.Value))).CommandTimeoutSeconds = commandTimeoutSeconds
            Next

            ' Index work happens after the data copy: indexes over the enumeration field move to
            ' the reference, then single-field indexes that became redundant are dropped, as the
            ' class remarks say.
            SubActions.Add(New ReplaceFieldInIndexes(field, myReplacingReference)).CommandTimeoutSeconds = commandTimeoutSeconds
            SubActions.Add(New RemoveSuperfluousSingleFieldIndexes(field.Parent)).CommandTimeoutSeconds = commandTimeoutSeconds

            ' Non-nullability is applied only after all rows have been filled, and only if the
            ' enumeration field was non-nullable.
            If Not field.IsNullable Then SubActions.Add(New ChangeFieldNullability(myReplacingReference, False))
            SubActions.Add(New RemoveField(field)).CommandTimeoutSeconds = commandTimeoutSeconds
        End Sub

        Public Sub New(ByVal field As EnumerationField, ByVal newTableName As String, ByVal newTableFriendlyName As String, ByVal captionFieldMaxLength As Integer, ByVal cascadeDeletes As Boolean, ByVal copyPermissions As Boolean, ByVal commandTimeoutSeconds As Integer)
            MyBase.New(field.Parent.Parent.Parent)
            Check(field, newTableName, newTableFriendlyName, captionFieldMaxLength, cascadeDeletes, copyPermissions, commandTimeoutSeconds)
        End Sub

    End Class


    Partial Public Class MoveReferenceFieldIntoNewMembershipTable : Inherits RecursiveUpdateActionBase

        Public ReadOnly Property NewTable() As MembershipTable
            Get
                Return myNewTable
            End Get
        End Property

        ''' <summary>
        ''' Replaces a reference with a membership table whose rows pair each parent row with the
        ''' row it referenced, then drops the reference.
        ''' </summary>
        Public Sub New(ByVal reference As ReferenceField, ByVal newTableName As String, ByVal cascadeDeletesFromParentTable As Boolean, ByVal copyPermissionsFromParentTable As Boolean)
            MyBase.New(reference.Parent.Parent.Parent)
            If String.IsNullOrEmpty(newTableName) Then Throw New ArgumentNullException("newTableName")
            ' The membership table links the reference's table (with the given cascade from the
            ' parent) and the reference's master table (keeping the reference's own cascade
            ' setting).
            myNewTable = New MembershipTable(newTableName, reference.Parent, cascadeDeletesFromParentTable, reference.MasterTable, reference.CascadeDeletes)
            SubActions.Add(New AddTable(Application, myNewTable))
            If copyPermissionsFromParentTable Then reference.Parent.EditView.Permissions.CopyPermissionsTo(myNewTable.AddEditView().Permissions, False)
            ' ReferenceField1 gets the parent row's primary key and ReferenceField2 the old
            ' reference value; rows whose reference is NULL get no membership row.
            SubActions.Add(New DirectSql(Application, String.Format("INSERT INTO {0} ({1}, {2}) SELECT {3}, {4} FROM {5} WHERE {4} IS NOT NULL;", _
                SqlScriptCreator.GetNativeTableName(myNewTable), myNewTable.ReferenceField1.Name, myNewTable.ReferenceField2.Name, Database.DefaultPrimaryKeyName, reference.Name, _
                SqlScriptCreator.GetNativeTableName(reference.Parent))))
            ' Removal is queued after the copy so the data is still readable when the INSERT runs.
            SubActions.Add(New RemoveField(reference))
        End Sub

    End Class


    ''' <summary>
    ''' SubActions to insert a BooleanField with the specified name and friendly name to the master table "reference" points to, with that value set to True for all master rows in "reference"' parent table.
    ''' Then create a new OneToOne Membership Table as a detail of that new BooleanField and add a row to the new table for each row in "reference"' parent table, with its Reference being the row previously referenced by that row in the old reference parent table.
    ''' Then replace "reference" by a new reference with the same name, otherwise same as Table, pointing to the new *new Membership Table instead.
    ''' </summary>
    Partial Public Class RedirectReferenceToBooleanDeterminedOneToOneDetailTable : Inherits RecursiveUpdateActionBase

        ''' <summary>
        ''' Both properties read from the sub action created in DoWork, which every constructor
        ''' runs.
        ''' </summary>
        Public ReadOnly Property NewBooleanField() As BooleanField
            Get
                Return myMainSubAction.NewBooleanField
            End Get
        End Property
        Public ReadOnly Property NewDetailTable() As Table
            Get
                Return myMainSubAction.NewDetailTable
            End Get
        End Property

        ''' <summary>
        ''' Builds the flag and the one-to-one detail table on the master, marks and copies the
        ''' referenced master rows, then swaps the reference to point at the detail table.
        ''' </summary>
        Private Sub DoWork(ByVal referenceField As ReferenceField, ByVal newFieldName As String, ByVal newFieldFriendlyName As String, ByVal newTableName As String, ByVal newTableFriendlyName As String)
            If referenceField Is Nothing Then Throw New ArgumentNullException("referenceField")
            If String.IsNullOrEmpty(newFieldName) Then Throw New ArgumentNullException("newFieldName")
            If String.IsNullOrEmpty(newTableName) Then Throw New ArgumentNullException("newTableName")
            myMainSubAction = New AddBooleanFieldAndOneToOneDetailTable(referenceField.MasterTable, newFieldName, newFieldFriendlyName, newTableName, newTableFriendlyName)
            SubActions.Add(myMainSubAction)

            ' Sets the flag to 1 on every master row referenced by at least one row of the
            ' reference's table; unreferenced master rows are not touched by this statement.
            SubActions.Add(New DirectSql(Application, String.Format("UPDATE {0} SET {1} = 1 WHERE EXISTS(SELECT * FROM {2} WHERE {2}.{3} = {0}.{4});", _
                SqlScriptCreator.GetNativeTableName(referenceField.MasterTable), myMainSubAction.NewBooleanField.Name, SqlScriptCreator.GetNativeTableName(referenceField.Parent), _
                referenceField.Name, Database.DefaultPrimaryKeyName)))
            ' Each flagged master row gets a detail row whose primary key and reference to the
            ' master are both the master's key, e.g. master key K gives detail row K referencing
            ' K.
            SubActions.Add(New DirectSql(Application, String.Format("INSERT INTO {0}({1}, {2}) SELECT {1}, {1} FROM {3} WHERE {4} = 1;", _
                SqlScriptCreator.GetNativeTableName(myMainSubAction.NewDetailTable), Database.DefaultPrimaryKeyName, myMainSubAction.NewDetailTable.FindReferenceField(referenceField.MasterTable).Name, SqlScriptCreator.GetNativeTableName(referenceField.MasterTable), _
                myMainSubAction.NewBooleanField.Name)))

            ' Because detail rows reuse the master keys, existing reference values stay valid when
            ' the target changes to the detail table; name, nullability, type, cascade,
            ' exploration style and friendly name are carried over.
            Dim newReferenceInReferenceField As New ReferenceField(referenceField.Name, referenceField.IsNullable, myMainSubAction.NewDetailTable, referenceField.Type, referenceField.CascadeDeletes, referenceField.ExplorationStyle)
            newReferenceInReferenceField.FriendlyName = referenceField.FriendlyName
            SubActions.DetermineUpdateStatements()
            SubActions.Add(New ReplaceField(referenceField, newReferenceInReferenceField))
        End Sub

        ''' <summary>
        ''' A null pattern yields Nothing, otherwise {0} is replaced by the value; e.g. "Is{0}" with
        ''' "Customer" gives "IsCustomer".
        ''' </summary>
        Private Function FormatString(ByVal pattern As String, ByVal value As String) As String
            Return If(pattern Is Nothing, Nothing, String.Format(pattern, value))
        End Function

        ''' <summary>
        ''' Field and table names are formed from the reference's Name, friendly names from its
        ''' FriendlyName; a null name pattern fails in DoWork's checks, while null friendly-name
        ''' patterns are passed on as Nothing.
        ''' </summary>
        Public Sub New(ByVal referenceField As ReferenceField, ByVal fieldNamePattern As String, ByVal fieldFriendlyNamePattern As String, ByVal tableNamePattern As String, ByVal tableFriendlyNamePattern As String)
            MyBase.New(referenceField.Parent.Parent.Parent)
            DoWork(referenceField, FormatString(fieldNamePattern, referenceField.Name), FormatString(fieldFriendlyNamePattern, referenceField.FriendlyName),
                FormatString(tableNamePattern, referenceField.Name), FormatString(tableFriendlyNamePattern, referenceField.FriendlyName))
        End Sub

    End Class


    ''' <summary>
    ''' Drops and re-adds the foreign key constraint of a ReferenceField with the new cascading delete behaviour.
    ''' </summary>
    Partial Public Class ChangeReferenceCascadingDeletes : Inherits UpdateActionBase

        ''' <summary>
        ''' Builds the whole drop-and-re-add script at construction time, and changes the model's
        ''' CascadeDeletes in the same step.
        ''' </summary>
        Public Sub New(ByVal field As ReferenceField, ByVal cascadeDeletes As Boolean)
            MyBase.New(field.Parent.Parent.Parent)
            If field Is Nothing Then Throw New ArgumentNullException("ref")
            ' Requesting the current value is rejected, so the script always changes the
            ' constraint.
            If field.CascadeDeletes = cascadeDeletes Then
                Throw New InvalidOperationException("You cannot change cascading deletes to the same value it already has.")
            End If

            ' The DROP is formatted before CascadeDeletes changes, and the ADD after it, each with
            ' the name from GetReferenceConstraintName.
            myStatement = String.Format("ALTER TABLE {0} DROP CONSTRAINT {1};", SqlScriptCreator.GetNativeTableName(field.Parent), SqlScriptCreator.GetReferenceConstraintName(field)) & Environment.NewLine
            field.CascadeDeletes = cascadeDeletes
            ' WITH CHECK makes SQL Server validate existing rows against the re-added foreign key.
            myStatement &= String.Format("ALTER TABLE {0} WITH CHECK ADD CONSTRAINT {1} FOREIGN KEY({2}) REFERENCES {3} ({4})", SqlScriptCreator.GetNativeTableName(field.Parent), SqlScriptCreator.GetReferenceConstraintName(field), field.Name, SqlScriptCreator.GetNativeTableName(field.MasterTable), Database.DefaultPrimaryKeyName)
            If field.CascadeDeletes Then
                myStatement &= " ON DELETE CASCADE"
            Else
                myStatement &= " ON DELETE NO ACTION"
            End If
            myStatement &= ";"
        End Sub

        ''' <summary>
        ''' Returns the script prepared in the constructor without building it again.
        ''' </summary>
        Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String
            Return myStatement
        End Function

    End Class


#End Region

#Region "Enumerations"


    ''' <summary>
    ''' Adds one entry to an EnumerationField, either an existing unattached entry object, a name,
    ''' or a name with a friendly name.
    ''' </summary>
    Public Class AddEnumerationFieldEntry : Inherits ChangeFieldRangeBase(Of EnumerationField, Integer)
        ''' <summary>
        ''' Parameter 0 is used in the base constructor call before any check could run, so the
        ''' analyzer warning about validating it is suppressed.
        ''' </summary>
        <SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId:="0")> _
        Public Sub New(ByVal field As EnumerationField, ByVal entry As EnumerationField.Entry)
            ' The range handed to the base is 0 and the entry count read before the new entry is
            ' added; e.g. 3 existing entries pass 0 and 3.
            MyBase.New(field, 0, field.Entries.Count)
            If entry Is Nothing Then Throw New ArgumentNullException("entry")
            ' An entry that already belongs to an EnumerationField is rejected, so one entry
            ' object is never shared between fields.
            If entry.Parent IsNot Nothing Then Throw New ArgumentException("entry must not belong to an EnumerationField already.")
            field.Entries.Add(entry)
        End Sub
        <SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId:="0")> _
        Public Sub New(ByVal field As EnumerationField, ByVal entryName As String)
            MyBase.New(field, 0, field.Entries.Count)
            If String.IsNullOrEmpty(entryName) Then Throw New ArgumentNullException("entryName")
            field.Entries.Add(entryName)
        End Sub
        <SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId:="0")> _
        Public Sub New(ByVal field As EnumerationField, ByVal entryName As String, ByVal entryFriendlyName As String)
            MyBase.New(field, 0, field.Entries.Count)
            If String.IsNullOrEmpty(entryName) Then Throw New ArgumentNullException("entryName")
            If String.IsNullOrEmpty(entryFriendlyName) Then Throw New ArgumentNullException("entryFriendlyName")
            field.Entries.Add(entryName, entryFriendlyName)
        End Sub
    End Class


#End Region
#End Region

End Namespace
