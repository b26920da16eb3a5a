' Collects a proposed change to one table row and stores it as a change request, rather than
' writing to the table itself. UpdateInsertStep shows the editable fields of a new or existing row
' and runs business rules while values change and again on commit. It can chain to another insert
' step, or to a step for choosing child inserts. FinishStep asks every step that implements
' IDataChangeRequestFiller to append its row and field requests to one shared
' DataChangeRequestInfo. It shows that request and collects a notification choice and remarks.
' DoWork then serializes the request into a new row of the change request table and saves it.
Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis
Imports MiraRex.Utilities
Imports MiraRex.ApplicationCreator.Wizards.DataChangeRequestWizardSteps
Imports MiraRex.ApplicationCreator.TableTypes
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.DataChangeRequests

Namespace Wizards.DataChangeRequestWizardSteps

#Region " UpdateInsertStep "

    ''' <summary>
    ''' This step is used to update/insert field values, either regarding a single table, or to add a detail 
    ''' row to a selected master row.
    ''' </summary>
    Public Class UpdateInsertStep
        Inherits FieldValuePairWizardStep
        Implements IDataChangeRequestFiller

        ''' <summary>
        ''' Supplies this step's unique name and creates the steps that follow it in GetNextStep.
        ''' </summary>
        Private myStepManager As StepManager
        Private myPayload As RowPayload
        ''' <summary>
        ''' Holds the existing row loaded for an update and stays Nothing for inserts. FillRequest
        ''' uses it to tell whether to compare values and where to read previous values.
        ''' </summary>
        Private myCurrentRow As DataRow
        ''' <summary>
        ''' Created in InitializeStep. For inserts it gets no row, so starting values are copied
        ''' into its Row. For updates it wraps the loaded row.
        ''' </summary>
        Private myRuleHandler As BusinessRuleHandler

        ''' <summary>
        ''' Only payload is checked for Nothing. The step name comes from the step manager, so
        ''' several instances of this step can coexist in one wizard.
        ''' </summary>
        Public Sub New(ByVal stepManager As StepManager, ByVal payload As RowPayload)
            MyBase.New(stepManager.GetUniqueStepName)
            If payload Is Nothing Then Throw New ArgumentNullException("payload")
            myStepManager = stepManager
            myPayload = payload
        End Sub

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            If myPayload.IsNewRow Then
                FriendlyName = "Neuanlage - " & myPayload.GetReferenceText
                Description = "Bitte geben Sie die Werte für den neuen Datensatz an:"
            Else
                FriendlyName = myPayload.GetReferenceText & " - Änderung"
                Description = "Bitte ändern Sie die Werte wie gewünscht:"
            End If

            ' The description gets a second line with the table name. For a detail row whose
            ' reference is named differently from the table, the field is added, for example table
            ' "Adressen" via field "Lieferadresse" gives "Adressen (von Feld Lieferadresse)".
            Description &= Environment.NewLine
            Description &= myPayload.Table.FriendlyName
            If myPayload.DetailReference IsNot Nothing AndAlso myPayload.DetailReference.FriendlyName <> myPayload.Table.FriendlyName Then
                Description &= " (von Feld " & myPayload.DetailReference.FriendlyName & ")"
            End If

            If myPayload.IsNewRow Then
                myRuleHandler = New BusinessRuleHandler(myPayload.Table)
            Else
                With (New DataAccessor(myPayload.Table))
                    myCurrentRow = .FindRow(myPayload.Id)
                    myRuleHandler = New BusinessRuleHandler(myPayload.Table, myCurrentRow)
                End With
            End If

            ' Skips the detail reference, whose value comes from the payload in FillRequest. It
            ' also skips hidden fields and system or server-determined fields, so only
            ' user-editable fields become pairs.
            For Each field As Field In myPayload.Table.Fields
                If field IsNot myPayload.DetailReference AndAlso _
                    field.UserInterface <> Field.UserInterfaceOption.Hidden AndAlso _
                    Not (field.IsSystemField Or field.IsServerDetermined) Then

                    Dim value As Object
                    If myCurrentRow IsNot Nothing Then
                        value = myCurrentRow(field.Name)
                    Else
                        value = field.NullOrDefaultValue
                    End If
                    ' Only inserts copy the value, so the rule handler sees the same defaults as
                    ' the user. For updates the handler already holds the real row.
                    If myPayload.IsNewRow Then myRuleHandler.Row(field.Name) = value
                    Me.Data.Add(field, value)
                End If
            Next

            ' The checkbox exists only for inserts through a one-to-many detail reference.
            ' Otherwise myAddAnotherRowField stays Nothing, which AddAnotherRow and FillRequest
            ' rely on.
            If myPayload.IsNewRow AndAlso myPayload.DetailReference IsNot Nothing _
                AndAlso myPayload.DetailReference.Type = ReferenceField.ReferenceType.OneToMany Then
                myAddAnotherRowField = New BooleanField("UpdateInsertWizardStepAddAnotherRowField")
                myAddAnotherRowField.FriendlyName = "Ich möchte noch einen weiteren solchen Datensatz (" & myPayload.Table.FriendlyName & ") hinzufügen."
                Me.Data.Add(myAddAnotherRowField)
            End If

            ' Forward is allowed at once; validation happens in CommitStep.
            Me.CanGoForward = True
        End Sub

        Private myAddAnotherRowField As BooleanField

        ''' <summary>
        ''' The base commit runs first. Only if it succeeds do field-based business rules run, and
        ''' any exception they throw is shown as a message and keeps the user on this step by
        ''' returning False.
        ''' </summary>
        <SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
        Public Overrides Function CommitStep() As Boolean
            If MyBase.CommitStep Then
                Try
                    myRuleHandler.CallFieldBasedBusinessRules()
                    Return True
                Catch ex As Exception
                    DisplayErrorMessage(ex.Message)
                End Try
            End If
            Return False
        End Function

        ''' <summary>
        ''' Setting it throws InvalidOperationException when the checkbox was never created, i.e. on
        ''' updates or inserts without a one-to-many reference.
        ''' </summary>
        Public Property AddAnotherRow() As Boolean
            Get
                Return ExistsAndIsTrue(myAddAnotherRowField)
            End Get
            Set(ByVal value As Boolean)
                If myAddAnotherRowField Is Nothing Then _
                    Throw New InvalidOperationException("AddAnotherRow can only be set on inserts in 1:n-references.")
                Me(myAddAnotherRowField) = value
            End Set
        End Property

        Public Overrides Function GetNextStep() As Wizards.WizardStepBase
            ' When checked, the next step inserts a fresh row with a new Guid under the same
            ' table, detail reference and master value. This lets the user add several detail rows
            ' to one master in sequence.
            If AddAnotherRow Then
                Return New UpdateInsertStep(myStepManager, New RowPayload(myPayload.Table, Guid.NewGuid, myPayload.Text, True, myPayload.DetailReference, myPayload.DetailValue))
            Else
                If myPayload.IsNewRow Then
                    ' For a new row, collects the detail references returned for its table whose
                    ' parent table has a master form and where some role may select and insert.
                    Dim refs As IEnumerable(Of ReferenceField) = (From ref As ReferenceField In _
                            myPayload.Table.FindDetailReferences(False, True) _
                              Where ref.Parent.MasterForm IsNot Nothing AndAlso _
                                DataChangeRequestWizard.SomeoneMaySelectAndDo(ref.Parent, Operations.InsertIntoFirstTable))

                    If refs.Count > 0 Then
                        ' Passes the new row's id so the chosen child rows can point to it.
                        Return New ChooseChildInsertReferencesStep(myStepManager, myPayload.Table, myPayload.Id, refs)
                    End If
                End If
                Return myStepManager.CreateNextStep
            End If
        End Function

        '#######################################################################################################
        '
        ' IDataChangeRequestFiller
        '
        '#######################################################################################################

        ReadOnly Property Payload() As RowPayload
            Get
                Return myPayload
            End Get
        End Property

        Public Sub FillRequest(ByVal request As DataChangeRequestInfo) Implements IDataChangeRequestFiller.FillRequest
            ' Adds exactly one row request, an Insert for new rows and an Update otherwise.
            With request.RowRequests.Add(New RowRequest(myPayload.Table.Name, myPayload.Id, LogicFunctions.IIf(Of TableRequest)(myPayload.IsNewRow, TableRequest.Insert, TableRequest.Update)))
                If myPayload.IsNewRow Then
                    ' The detail reference was left out of Data, so this extra field request is
                    ' what links a new detail row to its master through DetailValue.
                    If myPayload.DetailReference IsNot Nothing Then
                        With .FieldRequests.Add(New FieldRequest)
                            .IdentifierName = myPayload.DetailReference.Name
                            .DataTypeName = myPayload.DetailReference.DataType.FullName
                            .Value = myPayload.DetailValue
                        End With
                    End If
                End If
                For Each pair As FieldValuePair In Me.Data
                    ' Skips the checkbox. For updates it also skips values that equal the loaded
                    ' row, so changing Name from "A" to "B" with City untouched yields one field
                    ' request, for Name.
                    If pair.Field IsNot myAddAnotherRowField AndAlso _
                        (myCurrentRow Is Nothing OrElse Not Field.AreValuesEqual(myCurrentRow(pair.Field.Name), pair.Value)) Then
                        With .FieldRequests.Add(New FieldRequest)
                            .IdentifierName = pair.Field.Name
                            .DataTypeName = pair.Field.DataType.FullName
                            .Value = pair.Value
                            ' Updates record the old value as PreviousValue and inserts record
                            ' DBNull.
                            If myCurrentRow IsNot Nothing And Not myPayload.IsNewRow Then
                                .PreviousValue = myCurrentRow(pair.Field.Name)
                            Else
                                .PreviousValue = DBNull.Value
                            End If
                        End With
                    End If
                Next
            End With
        End Sub

        '#######################################################################################################
        '
        ' Delegates Handlers
        '
        '#######################################################################################################

        Private Sub UpdateInsertStep_PairValueChanged(ByVal sender As Object, ByVal e As FieldValuePairCollection.PairValueChangedEventArgs) _
            Handles Me.PairValueChanged
            ' The checkbox is not a table field, so its changes are kept away from the rule
            ' handler.
            If e.Pair.Field IsNot myAddAnotherRowField Then
                myRuleHandler.HandlePairValueChanged(Me.Data, e)
            End If
        End Sub

    End Class

#End Region


#Region " FinishStep "

    Public Class FinishStep
        Inherits FieldValuePairWizardStep

        Public Sub New()
            MyBase.New("Finish")
            MyBase.FriendlyName = "Fertigstellen"
        End Sub

        Private Function GetRequest() As DataChangeRequestInfo
            Dim returnValue As New DataChangeRequestInfo
            ' Walks the parent's steps in their order, so the row requests appear in step order.
            For Each step1 As Wizards.WizardStepBase In Parent.Steps
                Dim filler As IDataChangeRequestFiller = TryCast(step1, IDataChangeRequestFiller)
                If filler IsNot Nothing Then filler.FillRequest(returnValue)
            Next
            Return returnValue
        End Function

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            Description = "Der Assistent hat nun alle Informationen gesammelt. Wählen Sie 'Fertigstellen', um den Änderungsvorschlag abzuschicken."

            ' The request is captured here. Request and the review text reflect the filler steps
            ' as they stand when this step is initialized.
            myRequest = GetRequest()

            myNotifyViaMailField = New BooleanField("NotifyViaMail")
            myNotifyViaMailField.FriendlyName = "Ich möchte per E-Mail über das Ergebnis informiert werden."
            ' E-mail notification starts switched on.
            Me.Data.Add(myNotifyViaMailField, True)

            Dim wizard As DataChangeRequestWizard = DirectCast(Parent, DataChangeRequestWizard)
            ' Read-only, multi-line field showing the request's description for the user to check.
            myReviewField = New StringField("Review", True, 1, Integer.MaxValue)
            myReviewField.FriendlyName = "Gewünschte Änderungen:"
            myReviewField.UserInterface = Field.UserInterfaceOption.VisibleReadOnly
            wizard.ConfigureStringFieldForDisplayLinesAndWordWrap(myReviewField, 5, True)
            Me.Data.Add(myReviewField, myRequest.GetDescription)

            ' Copies the length limits of the change request table's remarks column so entered
            ' text fits when DoWork stores it.
            With DefaultObjects.ApplicationDescription.Database.DataChangeRequestTable.RemarksOrReasonField
                myRemarksOrReasonField = New StringField("RemarksOrReason", True, .MinLength, .MaxLength)
            End With
            myRemarksOrReasonField.FriendlyName = DefaultObjects.ApplicationDescription.Database.DataChangeRequestTable.RemarksOrReasonField.FriendlyName
            wizard.ConfigureStringFieldForDisplayLinesAndWordWrap(myRemarksOrReasonField, 2, False)
            Me.Data.Add(myRemarksOrReasonField)

            CanFinish = True
        End Sub

        Private myNotifyViaMailField As BooleanField
        Private myRequest As DataChangeRequestInfo
        Private myReviewField As StringField
        Private myRemarksOrReasonField As StringField

        Public Property NotifyViaMail() As Boolean
            Get
                ' Comparing with True.Equals makes Nothing or a non-Boolean value read as False.
                Return True.Equals(Me(myNotifyViaMailField))
            End Get
            Set(ByVal value As Boolean)
                Me(myNotifyViaMailField) = value
            End Set
        End Property

        Public ReadOnly Property Request As DataChangeRequestInfo
            Get
                Return myRequest
            End Get
        End Property

        Public ReadOnly Property RemarksOrReason As String
            Get
                ' Returns an empty string when nothing was entered, which DoWork's length check
                ' relies on.
                Return Me.FieldValueTyped(Of String)(myRemarksOrReasonField, String.Empty)
            End Get
        End Property
    End Class

#End Region

End Namespace

Namespace Wizards

    Public Class DataChangeRequestWizard
        Inherits WizardBase

        Private myTable As Table
        Private myPrimaryKey As Guid

        ''' <summary>
        ''' Uses the parent table's name alone when the reference is named like its master table.
        ''' Otherwise the reference name is appended, e.g. parent "Aufträge" with reference "Kunde"
        ''' to master "Kunden" gives "Aufträge (Kunde)".
        ''' </summary>
        Public Shared Function GetReferenceText(ByVal reference As ReferenceField) As String
            If reference Is Nothing Then
                Throw New ArgumentNullException("reference")
            ElseIf reference.FriendlyName = reference.MasterTable.FriendlyName Then
                Return reference.Parent.FriendlyName
            Else
                Return reference.Parent.FriendlyName & " (" & reference.FriendlyName & ")"
            End If
        End Function

        Public Shared Function SomeoneMaySelectAndDo(ByVal table As Table, ByVal op As Operations) As Boolean
            ' True only when MaxUIOperations contains every bit of SelectFromAllTables combined
            ' with op, the table has an edit view, and at least one role is granted that combined
            ' permission.
            Return (table.MaxUIOperations And (Operations.SelectFromAllTables Or op)) = (Operations.SelectFromAllTables Or op) _
                AndAlso table.EditView IsNot Nothing AndAlso _
                table.EditView.Permissions.GrantedRoles(Operations.SelectFromAllTables Or op).Count > 0
        End Function

        ''' <summary>
        ''' Empty hooks for UI layers to override; the base versions change nothing about the field.
        ''' </summary>
        Public Overridable Sub ConfigureEnumerationFieldForRadioButtons(ByVal field As EnumerationField)
        End Sub

        Public Overridable Sub ConfigureStringFieldForDisplayLinesAndWordWrap(ByVal field As StringField, ByVal lines As Integer, ByVal acceptsTab As Boolean)
        End Sub

        Public Overridable Function CreateFinishStep() As FinishStep
            Return New Wizards.DataChangeRequestWizardSteps.FinishStep
        End Function

        Public Sub New(ByVal table As Table, ByVal primaryKey As Guid)
            ' The wizard always starts with an IntroStep.
            MyBase.New(New IntroStep)
            If table Is Nothing Then Throw New ArgumentNullException("table")
            myTable = table
            myPrimaryKey = primaryKey
        End Sub

        Public ReadOnly Property Table() As Table
            Get
                Return myTable
            End Get
        End Property

        Public ReadOnly Property PrimaryKey As Guid
            Get
                Return myPrimaryKey
            End Get
        End Property

        ''' <summary>
        ''' Provided that you do overload this method:
        ''' Note that the row object passed in as a parameter is not bound to a dataset and will, therefore,
        ''' not reflect any changes you do to its contents.
        ''' </summary>
        Protected Overridable Sub HandleSavedRowAfterDoWork(ByVal row As DataRow)
        End Sub

        Protected Overrides Sub DoWork()
            Dim table As DataChangeRequestTable = DefaultObjects.ApplicationDescription.Database.DataChangeRequestTable
            ' Reads the notification flag, request and remarks from the first FinishStep among the
            ' wizard's steps.
            Dim finalStep As FinishStep = Me.GetFirstStep(Of FinishStep)()

            Dim dac As DataAccessor = table.CreateEditAccessor
            Dim row As DataRow = dac.NewRow

            row("CreationTime") = Now
            row("CreationUser") = SystemUserNameField.GetCurrentUserName
            row("EmailNotification") = finalStep.NotifyViaMail
            ' A new request starts in the table's new-entry state, and the collected request is
            ' stored in serialized form.
            row("State") = table.StateNewEntry.Value
            row("RequestInfo") = table.RequestInfoField.Serialize(finalStep.Request)
            ' Remarks are written only when non-empty, otherwise the column is left as the new row
            ' has it.
            If finalStep.RemarksOrReason.Length > 0 Then
                row("RemarksOrReason") = finalStep.RemarksOrReason
            End If

            dac.AddRow(row)
            dac.SaveData(True)

            ' Runs only after SaveData has returned, so overrides see the values as they were
            ' saved.
            HandleSavedRowAfterDoWork(row)

        End Sub

        Public Overrides ReadOnly Property Title() As String
            Get
                Return "Änderungsvorschlag für " & myTable.FriendlyName
            End Get
        End Property

    End Class

End Namespace
