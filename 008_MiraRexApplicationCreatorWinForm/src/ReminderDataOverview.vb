' Defines the reminder overview: its filter fields and toolbar commands, the query that lists
' reminders, and the commands that act on a selected row. EnsureDefinitionIsReadyInternal must run
' before CreateQuery, because the query reads the values of the three filter fields that method
' creates. CreateQuery in turn produces the alias columns ID, ResolvedDate and Reference, which
' the nested commands read from the selected row to decide whether they are enabled and what to
' act on.
Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.AdHocAnalysis
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.ApplicationCreator.TableTypes
Imports MiraRex.ApplicationCreator.DataOverview
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.WinForms.DataOverviewCommands

Public Class ReminderDataOverview
    Inherits DataOverviewDefinitionBase

    Public Sub New()
        MyBase.New(DefaultObjects.ApplicationDescription.Database.ReminderTable.Name)
        FriendlyName = DefaultObjects.ApplicationDescription.Database.ReminderTable.FriendlyName
        Description = "Bearbeiten Sie Wiedervorlagen für beliebige Datensätze innerhalb der Datenbank. Sie können" _
                          & " Sie auch in einem Datenformular über dessen Extras-Schaltfläche anlegen."
        Hints.Add(New Hints.DataOverviewDefinitionHint(My.Resources.Reminder))
    End Sub

    Private myDaysField As EnumerationField
    Private myShowOwnOnlyField As BooleanField
    Private myShowResolvedField As BooleanField

    Protected Overrides Sub EnsureDefinitionIsReadyInternal()
        ' Returns at once when filter fields exist, so fields and commands are built only while
        ' the filter list is still empty.
        If Not FilterFields.Count = 0 Then Return
        With FilterFields
            Dim orgEntries As EnumerationField = DefaultObjects.ApplicationDescription.ReminderCheckOnStartDaysOptionField
            myDaysField = New EnumerationField("Days", False)
            myDaysField.FriendlyName = "Offene anzeigen für"
            ' Only entries with a positive value are copied, keyed E0, E1 and so on by position,
            ' so this filter's value is an index into the copied list rather than the original
            ' option value.
            For Each enumEntry As EnumerationField.Entry In orgEntries.Entries
                If enumEntry.Value > 0 Then myDaysField.Entries.Add("E" & myDaysField.Entries.Count, enumEntry.FriendlyName)
            Next
            ' The stored user option, or -1 when none exists, is shifted down by one to become an
            ' index; for example, a stored value of 3 selects index 2, the third copied entry.
            ' Values below 1 fall back to the source field's default entry, shifted the same way.
            Dim initialValue As Integer = DefaultObjects.ApplicationDescription.UserOptions.GetValue(orgEntries.Name, -1)
            If initialValue < 1 Then myDaysField.DefaultValue = orgEntries.DefaultEntry.Value - 1 Else myDaysField.DefaultValue = initialValue - 1
            .Add(myDaysField)

            myShowOwnOnlyField = New BooleanField("ShowOwnOnly")
            myShowOwnOnlyField.FriendlyName = "Nur meine anzeigen"
            ' Defaults to showing only the current user's reminders when that days option is unset
            ' (-1) or not positive.
            myShowOwnOnlyField.DefaultValue = DefaultObjects.ApplicationDescription.UserOptions.GetValue( _
                DefaultObjects.ApplicationDescription.ReminderCheckOnStartDaysOptionField.Name, -1) <= 0
            .Add(myShowOwnOnlyField)

            myShowResolvedField = New BooleanField("ShowResolved")
            myShowResolvedField.FriendlyName = "Erledigte anzeigen"
            .Add(myShowResolvedField)
        End With

        With Commands
            ' The factory lambda builds a new NewReminderWizard each time the command runs.
            .Add(New InvokeWizard("New", Function() New NewReminderWizard, True) With {.FriendlyName = "Neu"}).Hints _
                .Add(New Hints.DataOverviewCommandImageHint(My.Resources.CommandReminderCreate))
            .Add(New EditSelectedReminderCommand()).Hints _
                .Add(New Hints.DataOverviewCommandImageHint(My.Resources.CommandReminderEdit))
            .Add(New ResolveSelectedReminderCommand()).Hints _
                .Add(New Hints.DataOverviewCommandImageHint(My.Resources.CommandReminderFinish))

            ' Add returns the command it added, which is kept as DefaultCommand before its image
            ' hint is attached.
            DefaultCommand = .Add(New OpenReferenceCommand())
            DefaultCommand.Hints.Add(New Hints.DataOverviewCommandImageHint(My.Resources.CommandOpen))

            .Add(New CopySelectedResults()).Hints.Add(New Hints.DataOverviewCommandImageHint(My.Resources.CommandCopy))
            .Add(New DataOverviewRefreshCommand()).Hints.Add(New Hints.DataOverviewCommandImageHint(My.Resources.CommandRefresh))
            .Add(New DataOverviewResetFilterCommand()).Hints.Add(New Hints.DataOverviewCommandImageHint(My.Resources.CommandResetFilters))
        End With
    End Sub

    Public Overrides Function CreateQuery() As QueryDefinition
        Dim reminders As ReminderTable = DefaultObjects.ApplicationDescription.Database.ReminderTable

        Dim result As New QueryDefinition(reminders, False)
        ' Position within the copied days entries, not the original option value.
        Dim reminderDaysIndex As Integer = FilterFields(myDaysField).IntegerValue
        Dim showResolved As Boolean = FilterFields(myShowResolvedField).IsTrue
        Dim ownOnly As Boolean = FilterFields(myShowOwnOnlyField).IsTrue

        result.AllowAllFields = True
        With result.Root.FieldInfos
            ' The key column is hidden but aliased ID; ResolveSelectedReminderCommand reads this
            ' column, and it is marked for finding the row again after a reload.
            With .Add(reminders.PrimaryKeyField)
                .DisplayValue = True
                .Visible = False
                .AliasName = "ID"
                .UseForRowReIdentification = True
            End With
            With .Add(reminders.ReminderDateField)
                .DisplayValue = True
                ' Selecting the last entry means no date limit. Otherwise the day count is the
                ' entry name's text before the first space, so a name such as "7 Tage" limits
                ' results to reminder dates up to today plus 7; a name that does not start with a
                ' number makes Integer.Parse throw.
                If Not reminderDaysIndex >= myDaysField.Entries.Count - 1 Then
                    .Conditions.IsSmallerThanOrEqual(Date.Today.AddDays(Integer.Parse(myDaysField.Entries( _
                                                                            reminderDaysIndex).FriendlyName.Split( _
                                                                            " "c)(0))))
                End If
                ' Resolved reminders are listed newest first, and open ones with the earliest
                ' reminder date first.
                If showResolved Then
                    .SortDirection = FieldInfo.SortDirectionType.Descending
                Else
                    .SortDirection = FieldInfo.SortDirectionType.Ascending
                End If
            End With
            With .Add(reminders.CreationUserField)
                .DisplayValue = True
                .SortDirection = FieldInfo.SortDirectionType.Ascending
                ' The creating user is compared with the current user name, so this keeps only
                ' reminders the current user created.
                If ownOnly Then
                    .Conditions.IsEqual(SystemUserNameField.GetCurrentUserName)
                End If
            End With

            .Add(reminders.CaptionField).DisplayValue = True
            ' Aliased Reference for OpenReferenceCommand, which deserializes this column's value.
            With .Add(reminders.ArbitraryReferenceField)
                .DisplayValue = True
                .AliasName = "Reference"
            End With
            With .Add(reminders.ResolvedDateField)
                .DisplayValue = True
                .AliasName = "ResolvedDate"
                ' In open-only mode the column is still selected but hidden, so the ResolvedDate
                ' lookups in the commands' CanExecute work in both modes.
                If Not showResolved Then
                    .Visible = False
                    .Conditions.Add(New EqualsCondition)
                End If
            End With
            If showResolved Then
                .Add(reminders.ResolverNameField).DisplayValue = True
            End If
            With .Add(reminders.RemarksField)
                .DisplayValue = True
                .AliasName = "Remarks"
            End With
        End With

        Return result
    End Function

    Partial Private Class EditSelectedReminderCommand
        Inherits InvokeWizardOnSelectedRow

        Friend Sub New()
            ' The wizard is built from the selected row's GUID primary key each time the command
            ' runs.
            MyBase.New("Edit", Function(args) New EditReminderWizard(args.GuidValue(DefaultObjects.ApplicationDescription.Database.ReminderTable.PrimaryKeyField)), True)
            FriendlyName = "Bearbeiten"
        End Sub

        Public Overrides Function CanExecute(ByVal args As DataOverviewCommandArgs) As Boolean
            ' Editing is offered only for rows whose ResolvedDate is DBNull, that is, open
            ' reminders.
            Return MyBase.CanExecute(args) _
                AndAlso Convert.IsDBNull(args.UnformattedRow("ResolvedDate"))
        End Function
    End Class

    Private Class ResolveSelectedReminderCommand
        Inherits DataOverviewSelectedRowCommandBase

        Friend Sub New()
            MyBase.New("Resolve", DefaultObjects.ApplicationDescription.Database.ReminderTable.PrimaryKeyField, True)
            FriendlyName = "Erledigt"
        End Sub

        Public Overrides Function CanExecute(ByVal args As DataOverviewCommandArgs) As Boolean
            Return MyBase.CanExecute(args) _
                AndAlso System.Convert.IsDBNull(args.UnformattedRow("ResolvedDate"))
        End Function

        Public Overrides Sub Execute(ByVal args As DataOverviewCommandArgs)
            Dim reminders As ReminderTable = DefaultObjects.ApplicationDescription.Database.ReminderTable
            Dim myDataAccessor As New DataAccessor(reminders)
            ' The row is reloaded from the database by the ID column rather than edited from the
            ' overview's result; if it no longer exists, nothing happens.
            Dim reminder As DataRow = myDataAccessor.FindRow(CType(args.UnformattedRow("ID"), Guid))
            ' Without a user interface connector the reminder is resolved without confirmation;
            ' with one, it proceeds only if the warning is confirmed.
            If reminder IsNot Nothing _
                    AndAlso (args.UserInterfaceConnector Is Nothing _
                                 OrElse args.UserInterfaceConnector.QueryWarning(String.Format( _
                                                                                 "Möchten Sie die Wiedervorlage{0}{0}{1}" _
                                                                                     & "{0}{0}als erledigt kennzeichnen?", _
                                                                                 Environment.NewLine, _
                                                                                 reminders.RowDescriptionByEditView( _
                                                                                 reminder, Nothing)))) Then
                ' Only the IsResolved flag is written; the accessor then saves, and the overview
                ' reloads when a connector is present.
                reminder.Item(reminders.IsResolvedField.Name) = True
                myDataAccessor.SaveData()
                If args.UserInterfaceConnector IsNot Nothing Then args.UserInterfaceConnector.ReloadData(True, False)
            End If
        End Sub
    End Class

    Private Class OpenReferenceCommand
        Inherits DataOverviewSelectedRowCommandBase

        Friend Sub New()
            MyBase.New("OpenReference", DefaultObjects.ApplicationDescription.Database.ReminderTable.PrimaryKeyField, False)
            FriendlyName = "Datensatz öffnen"
            Description = "Öffnet den Datensatz, auf den sich die Wiedervorlage bezieht"
        End Sub

        ''' <summary>
        ''' Returns the reference only when the column is non-null, deserializes to a value, and
        ''' names an existing table that has a master form, and the current user is granted
        ''' SelectFromAllTables on that table's edit view; any failed check yields Nothing.
        ''' </summary>
        Private Shared Function GetReference(ByVal args As DataOverviewCommandArgs) As ArbitraryReferenceValue
            If Not Convert.IsDBNull(args.UnformattedRow("Reference")) Then
                Dim reminders As ReminderTable = DefaultObjects.ApplicationDescription.Database.ReminderTable
                Dim value As ArbitraryReferenceValue = CType(reminders.ArbitraryReferenceField, SerializableValueField( _
                            Of ArbitraryReferenceValue)).Deserialize(args.UnformattedRow("Reference"))
                If value IsNot Nothing Then
                    Dim tbl As Table = DefaultObjects.ApplicationDescription.Database.Tables(value.TableName)
                    If tbl IsNot Nothing AndAlso tbl.MasterForm IsNot Nothing _
                            AndAlso tbl.EditView.Permissions.GetCurrentUserPermissions.IsGranted(Operations.SelectFromAllTables) Then
                        Return value
                    End If
                End If
            End If
            Return Nothing
        End Function

        Public Overrides Function CanExecute(ByVal args As DataOverviewCommandArgs) As Boolean
            Return MyBase.CanExecute(args) _
                AndAlso Not GetReference(args) Is Nothing
        End Function

        Public Overrides Sub Execute(ByVal args As DataOverviewCommandArgs)
            ' The reference is checked again when the command runs, since permissions or the row
            ' can change after CanExecute ran. The table is then looked up by name once more, and
            ' its master form is opened at the referenced primary key.
            Dim value As ArbitraryReferenceValue = GetReference(args)
            If value IsNot Nothing Then _
                ApplicationCompleter.DefaultApplicationCompleter.ShowDatabaseForm(DefaultObjects.ApplicationDescription _
                                                                                      .Database.Tables(value.TableName) _
                                                                                      .MasterForm, value.PrimaryKey)
        End Sub
    End Class
End Class
