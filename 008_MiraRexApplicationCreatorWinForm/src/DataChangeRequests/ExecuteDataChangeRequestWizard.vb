Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.TableTypes
Imports MiraRex.ApplicationCreator.DataChangeRequests
Imports Field = MiraRex.ApplicationCreator.Field
Imports MiraRex.ApplicationCreator.WinForms.Hints
Imports MiraRex.ApplicationCreator.Reporting

Namespace DataChangeRequests

    Public Class ExecuteDataChangeRequestWizard
        Inherits WizardBase

        Public Sub New(ByVal requestPrimaryKey As Guid)
            MyBase.New(New IntroStep())

            If Me.RequestAccessor.LoadData(False, requestPrimaryKey) = 0 Then
                Throw New ArgumentException("Invalid requestPrimaryKey.", "requestPrimaryKey")
            Else
                myRequestRow = Me.RequestAccessor.FirstRow
            End If
        End Sub

        Public ReadOnly Property RequestAccessor() As DataAccessor
            Get
                Return myRequestAccessor
            End Get
        End Property
        Private myRequestAccessor As New DataAccessor("DataChangeRequest")

        Public ReadOnly Property RequestRow() As DataRow
            Get
                Return myRequestRow
            End Get
        End Property
        Private myRequestRow As DataRow

#Region "Utility methods"

        <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
        Private Sub DisplayPrintPreview(ByVal errorMessage As String)

            Dim refuseReason As String
            If Me.GetFirstStep(Of DecisionStep).Accepted Then
                refuseReason = String.Empty
            Else
                refuseReason = Me.GetFirstStep(Of RefuseReasonStep).ReasonForRefuse
            End If

            Dim preview As New DataChangeRequestPrintPreview()
            preview.PrintData = New DataChangeRequestPrintData(False,
                                                               DirectCast(Me.RequestRow("CreationUser"), String),
                                                               DirectCast(Me.RequestRow("CreationTime"), Date),
                                                               Me.GetFirstStep(Of IntroStep).Request,
                                                               errorMessage,
                                                               refuseReason,
                                                               errorMessage,
                                                               DirectCast(Me.RequestRow("LastUpdateUser"), String),
                                                               DirectCast(Me.RequestRow("LastUpdateTime"), Date))
            preview.MdiParent = ApplicationCompleter.DefaultApplicationCompleter.MainForm
            preview.Show()
        End Sub

#End Region

#Region "Implementation of WizardBase"

        <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
        Protected Overrides Sub DoWork()
            Dim table As DataChangeRequestTable = DefaultObjects.ApplicationDescription.Database.DataChangeRequestTable

            Dim intro = Me.GetFirstStep(Of IntroStep)()
            If intro.Request.IsValid Then

                Dim decision = Me.GetFirstStep(Of DecisionStep)()

                If decision IsNot Nothing AndAlso decision.ShowDetailsFirst Then
                    'Just show the data

                    If intro.Request.RowRequests.Count > 0 Then
                        ApplicationCompleter.DefaultApplicationCompleter.ShowDatabaseForm(intro.Request.RowRequests(0).Table.MasterForm, intro.Request.RowRequests(0).RowId)
                    End If
                Else
                    Dim refusal = Me.GetFirstStep(Of RefuseReasonStep)()
                    Dim failReason As String

                    If refusal Is Nothing Then
                        'Accept and execute
                        failReason = table.AcceptAndExecuteRequest(DirectCast(Me.RequestRow("ID"), Guid))
                        If failReason.Length > 0 Then
                            Me.DisplayErrorMessage("Der Änderungsvorschlag ist fehlgeschlagen: " & failReason)
                        End If
                    Else
                        'Refuse
                        failReason = String.Empty
                        table.DenyRequest(DirectCast(Me.RequestRow("ID"), Guid), refusal.ReasonForRefuse)
                    End If

                    ApplicationCompleter.DefaultApplicationCompleter.DataChangeNotifier.BroadcastTableChange(DefaultObjects.ApplicationDescription.Database.DataChangeRequestTable)

                    ApplicationCompleter.DefaultApplicationCompleter.MainForm.PerformDataDocumentCommand(IDataDocument.DataDocumentCommand.Reload, False)

                    Dim finishing = Me.GetFirstStep(Of FinishStep)()
                    If finishing.Print Then
                        Me.DisplayPrintPreview(failReason)
                    End If
                End If

            Else
                table.FailRequest(DirectCast(Me.RequestRow("ID"), Guid), "Der Änderungsvorschlag war ungültig, veraltet oder fehlerhaft und konnte nicht umgesetzt werden.")
            End If
        End Sub

        Public Overrides ReadOnly Property Title() As String
            Get
                Return "Änderungsvorschlag bearbeiten"
            End Get
        End Property

#End Region

#Region "Step classes"

        Private MustInherit Class FastDecisionStepBase
            Inherits FieldValuePairWizardStep

            Protected Sub New(ByVal name As String)
                MyBase.New(name)
            End Sub

            Public Overrides Sub InitializeStep()
                Me.InitializeStep(True)
            End Sub

            Public Overloads Sub InitializeStep(ByVal addFastDecisionField As Boolean)
                MyBase.InitializeStep()

                If addFastDecisionField Then
                    Me.myFastDecisionField = New BooleanField("FastDecision")
                    Me.myFastDecisionField.FriendlyName = "Ich kann sofort entscheiden, ohne weitere Details zu sehen"
                    MyBase.Data.Add(Me.myFastDecisionField)
                End If
            End Sub
            Private myFastDecisionField As BooleanField

            Public ReadOnly Property FastDecision() As Boolean
                Get
                    Return Me.ExistsAndIsTrue(Me.myFastDecisionField)
                End Get
            End Property

        End Class

        Private Class IntroStep
            Inherits FastDecisionStepBase

            Public Sub New()
                MyBase.New("Welcome")
                Me.FriendlyName = "Willkommen"
                Me.Description = "Dieser Assistent führt Sie bei der Bearbeitung eines Änderungsvorschlags für Daten. Prüfen Sie bitte den Vorschlag und wählen Sie 'Weiter':"
            End Sub

            Private Function GetRequest(ByRef remarksOrReason As String) As DataChangeRequestInfo
                Dim requestInfoField As DataChangeRequestField = DefaultObjects.ApplicationDescription.Database.DataChangeRequestTable.RequestInfoField
                Dim dataRow As DataRow = DirectCast(Me.Parent, ExecuteDataChangeRequestWizard).RequestRow
                remarksOrReason = dataRow("RemarksOrReason").ToString
                Return requestInfoField.Deserialize(dataRow("RequestInfo"))
            End Function

            Public Overrides Sub InitializeStep()
                Dim remarksOrReason As String = String.Empty
                Me.myRequest = Me.GetRequest(remarksOrReason)
                MyBase.InitializeStep(Me.myRequest.IsValid)

                Dim requestDescriptionField As New StringField("Request", True, 0, Integer.MaxValue)
                requestDescriptionField.FriendlyName = "Kurzinfo"
                requestDescriptionField.UserInterface = Field.UserInterfaceOption.VisibleReadOnly
                requestDescriptionField.Hints.Add(New StringFieldLayoutHint(6, True, True, True))
                MyBase.Data.Add(requestDescriptionField, Me.myRequest.GetDescription)

                Dim sourceField As StringField = DefaultObjects.ApplicationDescription.Database.DataChangeRequestTable.RemarksOrReasonField
                Me.myRemarksOrReasonField = New StringField("RemarksOrReason", True, 0, sourceField.MaxLength)
                Me.myRemarksOrReasonField.FriendlyName = sourceField.FriendlyName
                Me.myRemarksOrReasonField.UserInterface = Field.UserInterfaceOption.VisibleReadOnly
                sourceField = Nothing
                Me.myRemarksOrReasonField.Hints.Add(New StringFieldLayoutHint(2, True, False, True))
                MyBase.Data.Add(Me.myRemarksOrReasonField, remarksOrReason)

                If Me.myRequest.IsValid Then
                    Me.CanGoForward = True
                Else
                    Me.Description = "HINWEIS: Dieser Änderungsvorschlag ist ungültig oder veraltet. Sie können Sie nicht realisieren." & Environment.NewLine & Environment.NewLine & _
                                     "Wählen Sie Fertigstellen, um den Änderungsvorschlag als fehlgeschlagen abzuschließen."
                    Me.CanFinish = True
                End If
            End Sub
            Private myRemarksOrReasonField As StringField

            Public Overrides Function CommitStep() As Boolean
                If MyBase.CommitStep Then
                    If Me.myRequest.IsValid Then
                        Return True
                    Else
                        Return Me.QueryWarningMessage("Der ungültige Änderungsvorschlag wird als fehlgeschlagen abgeschlossen.")
                    End If
                Else
                    Return False
                End If
            End Function

            Public Overrides Function GetNextStep() As WizardStepBase
                If Me.FastDecision Then
                    Return New DecisionStep()
                ElseIf Me.myRequest.RowRequests.Count > 0 Then
                    Return New RowRequestCheckStep(0)
                Else
                    Return New FinishStep()
                End If
            End Function

            Public ReadOnly Property Request() As DataChangeRequestInfo
                Get
                    Return Me.myRequest
                End Get
            End Property
            Private myRequest As DataChangeRequestInfo

        End Class
      
        Private Class RowRequestCheckStep
            Inherits FastDecisionStepBase

            Public Sub New(ByVal rowRequestIndex As Integer)
                MyBase.New("CheckData" & rowRequestIndex.ToString(System.Globalization.CultureInfo.InvariantCulture))
                Me.myRowRequestIndex = rowRequestIndex
            End Sub
            Private myRowRequestIndex As Integer

            Public Overrides Sub InitializeStep()
                MyBase.InitializeStep()

                Me.myRequest = DirectCast(MyBase.Parent, ExecuteDataChangeRequestWizard).GetFirstStep(Of IntroStep)().Request

                Dim r As RowRequest = Me.myRequest.RowRequests(Me.myRowRequestIndex)
                Me.FriendlyName = r.Table.FriendlyName
                Me.Description = "Prüfen Sie bitte: In der Datei " & Me.FriendlyName
                Select Case r.Request
                    Case TableRequest.Insert
                        Me.Description &= " soll ein neuer Datensatz mit folgendem Inhalt angelegt werden:"
                    Case TableRequest.Update
                        Me.Description &= " soll dieser Datensatz geändert werden:" & Environment.NewLine
                    Case TableRequest.Delete
                        Me.Description &= " soll dieser Datensatz gelöscht werden:" & Environment.NewLine
                End Select
                If r.Request <> TableRequest.Insert Then
                    Me.Description &= r.Table.RowDescription(r.RowId)
                End If
                If r.Request <> TableRequest.Delete Then
                    'There are values to access
                    For Each fieldRequest As FieldRequest In r.FieldRequests
                        Dim clonedField As Field = fieldRequest.Field(r.Table).Clone(fieldRequest.Field(r.Table).IsNullable)
                        clonedField.UserInterface = Field.UserInterfaceOption.VisibleReadOnly
                        MyBase.Data.Add(clonedField, fieldRequest.Value)
                    Next
                End If
                r = Nothing

                MyBase.CanGoForward = True
            End Sub
            Private myRequest As DataChangeRequestInfo

            Public Overrides Function GetNextStep() As WizardStepBase
                If Me.FastDecision Then
                    Return New DecisionStep()
                ElseIf Me.myRowRequestIndex < Me.myRequest.RowRequests.Count - 1 Then
                    Return New RowRequestCheckStep(Me.myRowRequestIndex + 1)
                Else
                    Return New DecisionStep()
                End If
            End Function

        End Class
      
        Private Class DecisionStep
            Inherits FieldValuePairWizardStep

            Public Sub New()
                MyBase.New("Decision")
                Me.FriendlyName = "Entscheidung"
                Me.Description = "Bitte entscheiden Sie über den Änderungsvorschlag:"
            End Sub

            Public Overrides Sub InitializeStep()
                MyBase.InitializeStep()

                Me.myDecisionField = New EnumerationField("Decision", False)
                Me.myDecisionField.FriendlyName = "Enscheidung"
                With Me.myDecisionField.Entries
                    .Add("Accept", "Akzeptieren und die Änderungen durchführen")
                    .Add("Refuse", "Ablehnen")
                    .Add("ShowForm", "Noch nicht entscheiden, erst den ganzen Datensatz zeigen")
                End With
                Me.myDecisionField.Hints.Add(New EnumerationFieldLayoutHint(EnumerationFieldLayoutHint.LayoutStyle.RadioButtonsVertical))
                MyBase.Data.Add(Me.myDecisionField)

                MyBase.CanGoForward = True
            End Sub
            Private myDecisionField As EnumerationField

            Public ReadOnly Property Accepted() As Boolean
                Get
                    Return "Accept".Equals(Me.FieldValue(Me.myDecisionField))
                End Get
            End Property

            Public ReadOnly Property ShowDetailsFirst() As Boolean
                Get
                    Return "ShowForm".Equals(Me.FieldValue(Me.myDecisionField))
                End Get
            End Property

            Public Overrides Function GetNextStep() As WizardStepBase
                If Me.Accepted Or Me.ShowDetailsFirst Then
                    Return New FinishStep()
                Else
                    Return New RefuseReasonStep()
                End If
            End Function

        End Class

        Private Class RefuseReasonStep
            Inherits FieldValuePairWizardStep

            Public Sub New()
                MyBase.New("Reason")
                Me.FriendlyName = "Ablehnung"
                Me.Description = "Bitte geben Sie den Grund für die Ablehnung an:"
            End Sub

            Public Overrides Sub InitializeStep()
                MyBase.InitializeStep()

                Me.myReasonForRefuse = DirectCast(DefaultObjects.ApplicationDescription.Database.DataChangeRequestTable.ReasonForStatusField.Clone(False), StringField)
                Me.myReasonForRefuse.FriendlyName = "Grund für die Ablehnung"
                Me.myReasonForRefuse.UserInterface = Field.UserInterfaceOption.Editable
                MyBase.Data.Add(Me.myReasonForRefuse)

                MyBase.CanGoForward = True
            End Sub
            Private myReasonForRefuse As StringField

            Public ReadOnly Property ReasonForRefuse() As String
                Get
                    If MyBase.IsDBNull(Me.myReasonForRefuse) Then
                        Return String.Empty
                    Else
                        Return DirectCast(MyBase.FieldValue(Me.myReasonForRefuse), String)
                    End If
                End Get
            End Property

            Public Overrides Function GetNextStep() As WizardStepBase
                Return New FinishStep()
            End Function

        End Class
      
        Private Class FinishStep
            Inherits FieldValuePairWizardStep

            Public Sub New()
                MyBase.New("Finish")
                Me.FriendlyName = "Fertigstellen"
                Me.Description = "Der Assistent hat jetzt alle nötigen Informationen. Klicken Sie auf 'Fertigstellen', um fortzufahren." & _
                                Environment.NewLine & Environment.NewLine & _
                                "Sie können alle Daten des Vorgangs jederzeit wieder anzeigen lassen, auch ohne sie gedruckt zu haben."
                MyBase.CanFinish = True
            End Sub

            Public Overrides Sub InitializeStep()
                MyBase.InitializeStep()

                Me.myPrintField = New BooleanField("Print")
                Me.myPrintField.FriendlyName = "Ich möchte zusätzlich einen Ausdruck des Vorgangs."
                MyBase.Data.Add(Me.myPrintField)
            End Sub
            Private myPrintField As BooleanField

            Public ReadOnly Property Print() As Boolean
                Get
                    Return MyBase.FieldValueTyped(Of Boolean)(Me.myPrintField, False)
                End Get
            End Property

        End Class

#End Region

    End Class

    Public Class OpenDataChangeRequestOverviewFormSpecialAction
        Implements ISpecialProcedureAction

        Public Sub Execute(ByVal args As SpecialProcedureActionArguments) Implements ISpecialProcedureAction.Execute
            ApplicationCompleter.DefaultApplicationCompleter.ShowDataChangeRequestOverviewFormIfAppropriate(False)
        End Sub

    End Class

End Namespace
