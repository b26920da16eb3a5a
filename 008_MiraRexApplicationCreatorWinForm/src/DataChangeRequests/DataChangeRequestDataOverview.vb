' Defines a data overview that lists data change requests and lets users filter, open, refresh and
' process them. EnsureDefinitionIsReadyInternal creates the three boolean filters and the commands
' once, and keeps references to the filter fields. CreateQuery reads the current filter values
' through those same references and passes them to the request table's query builder, so it
' depends on setup having run first. The default command starts the processing wizard on the
' selected row, but only when that row's state is new or failed.
Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.Reporting
Imports MiraRex.ApplicationCreator.DataOverview
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.WinForms.DataOverviewCommands
Imports MiraRex.ApplicationCreator.WinForms.Hints

Namespace DataChangeRequests
Partial Public Class DataChangeRequestDataOverview
   Inherits DataOverviewDefinitionBase

   ''' <summary>
   ''' Kept so CreateQuery can look up this filter's current value by the same instance that was
   ''' added to FilterFields; the next two fields serve the same purpose.
   ''' </summary>
   Private myShowFailedRequestsField As BooleanField

   Private myShowProcessedRequestsField As BooleanField

   Private myLimitRowsField As BooleanField

   Public Sub New()
      MyBase.New("HandleDataChangeRequests")

      Me.FriendlyName = "Änderungsvorschläge bearbeiten"
      Me.Description = "Die folgenden Änderungsvorschläge stehen zur Bearbeitung an:"

      Me.Hints.Add(New DataOverviewDefinitionHint(My.Resources.DataChangeRequestIcon, AdHocAnalysisQueryExecutionControl.AutoSizeStyle.AutoSize))
   End Sub

   Protected Overrides Sub EnsureDefinitionIsReadyInternal()
      ' The Count check makes setup run once; without it, a second call would add duplicate
      ' filters and commands and replace the stored field references.
      If Me.FilterFields.Count = 0 Then
         With Me.FilterFields
            myShowFailedRequestsField = New BooleanField("ShowFailedRequests")
            myShowFailedRequestsField.FriendlyName = "Fehlgeschlagene Versuche anzeigen"
            .Add(myShowFailedRequestsField)

            myShowProcessedRequestsField = New BooleanField("ShowProcessedRequests")
            myShowProcessedRequestsField.FriendlyName = "Bereits bearbeitete Vorschläge anzeigen"
            .Add(myShowProcessedRequestsField)

            myLimitRowsField = New BooleanField("LimitRows", True)
            myLimitRowsField.FriendlyName = "Anzahl beschränken"
            .Add(myLimitRowsField)
         End With

         With Me.Commands
            ' Add returns the command it added, so the processing command becomes the default and
            ' then gets its image hint on the next line.
            Me.DefaultCommand = .Add(New ProcessRequestCommand)
            Me.DefaultCommand.Hints.Add(New DataOverviewCommandImageHint(My.Resources.CommandReminderEdit))

            ' Opens the master form for the selected row, located by the request table's primary
            ' key.
            .Add(New ShowMasterForm(DefaultObjects.ApplicationDescription.Database.DataChangeRequestTable.PrimaryKeyField)).Hints.Add(New DataOverviewCommandImageHint(My.Resources.CommandOpen))
            .Add(New DataOverviewRefreshCommand).Hints.Add(New DataOverviewCommandImageHint(My.Resources.CommandRefresh))
         End With
      End If
   End Sub

   Public Overrides Function CreateQuery() As AdHocAnalysis.QueryDefinition
      ' The arguments go in the order failed, processed, limit rows; this relies on
      ' EnsureDefinitionIsReadyInternal having set the three stored fields.
      Return DefaultObjects.ApplicationDescription.Database.DataChangeRequestTable.CreateQuery(Me.FilterFields(myShowFailedRequestsField).IsTrue, Me.FilterFields(myShowProcessedRequestsField).IsTrue, Me.FilterFields(myLimitRowsField).IsTrue)
   End Function

   Private Class ProcessRequestCommand
      Inherits InvokeWizardOnSelectedRow

      Public Overrides Function CanExecute(ByVal args As DataOverviewCommandArgs) As Boolean
         ' The base check comes first, so the row's state is read only when the base class already
         ' allows the command.
         If MyBase.CanExecute(args) Then
            ' If the state cannot be read, the fallback Realized makes the command unavailable
            ' rather than letting it run.
            Dim state = args.FieldValueTyped(Of TableTypes.DataChangeRequestTable.StateValue)(args.Query.FindFieldInfo(DefaultObjects.ApplicationDescription.Database.DataChangeRequestTable.StateField).Field, TableTypes.DataChangeRequestTable.StateValue.Realized)
            ' Only new and failed requests can be processed: a Failed row yields True, while a
            ' Realized row, or a state that could not be read, yields False.
            Return state = TableTypes.DataChangeRequestTable.StateValue.NewRequest Or state = TableTypes.DataChangeRequestTable.StateValue.Failed
         Else
            Return False
         End If
      End Function

      Public Sub New()
         ' The factory builds the execution wizard from the selected row's Guid primary key each
         ' time the command runs.
         MyBase.New("ProcessRequest", Function(args) New ExecuteDataChangeRequestWizard(args.GuidValue(DefaultObjects.ApplicationDescription.Database.DataChangeRequestTable.PrimaryKeyField)), True)
      End Sub
   End Class
End Class
End Namespace
