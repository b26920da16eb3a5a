Imports MiraRex.Utilities.Collections

Namespace Wizards
    ''' <summary>
    ''' Base class for wizards.
    ''' </summary>
    Public MustInherit Class WizardBase
        Implements IHintable, ICheckable

        ''' <summary>
        ''' Returns the title of the wizard to be displayed in headers etc.
        ''' </summary>
        Public MustOverride ReadOnly Property Title() As String

        ''' <summary>
        ''' When implemented in a derived class, does all the (optional final)
        ''' work from the completed wizard.
        ''' </summary>
        ''' <remarks>
        ''' It is guaranteed that <see cref="WizardStepBase.CommitStep"/> 
        ''' is called once after the last step is completed using wizards flow
        ''' control and before DoWork gets called.
        ''' </remarks>
        Protected MustOverride Sub DoWork()

        ''' <summary>
        ''' Is raised when the wizard's Forward command is initiated
        ''' by the user and all steps are ready to go.
        ''' </summary>
        ''' <remarks>
        ''' <seealso cref="GoingBack"/>
        ''' </remarks>
        Public Event GoingForward As EventHandler

        ''' <summary>
        ''' Raises the <see cref="GoingForward"/> event.
        ''' </summary>
        Protected Sub OnGoingForward()
            RaiseEvent GoingForward(Me, EventArgs.Empty)
        End Sub

        Public Event GoingBack As EventHandler
        Protected Sub OnGoingBack()
            RaiseEvent GoingBack(Me, EventArgs.Empty)
        End Sub

        Public Event CurrentStepIndexChanged As EventHandler
        Protected Sub OnCurrentStepIndexChanged()
            RaiseEvent CurrentStepIndexChanged(Me, EventArgs.Empty)
        End Sub

        Public Event CurrentStepChanged As EventHandler
        Protected Sub OnCurrentStepChanged()
            RaiseEvent CurrentStepChanged(Me, EventArgs.Empty)
        End Sub

        Public Event CurrentStepEntered As EventHandler

        Public Event GoneForward As EventHandler
        Protected Sub OnGoneForward()
            RaiseEvent GoneForward(Me, EventArgs.Empty)
        End Sub

        Public Event GoneBack As EventHandler
        Protected Sub OnGoneBack()
            RaiseEvent GoneBack(Me, EventArgs.Empty)
        End Sub

        Protected Sub OnCurrentStepEntered()
            RaiseEvent CurrentStepEntered(Me, EventArgs.Empty)
        End Sub

        Public Event CanAbortChanged As EventHandler
        Protected Sub OnCanAbortChanged()
            RaiseEvent CanAbortChanged(Me, EventArgs.Empty)
        End Sub

        Public Event CanGoBackChanged As EventHandler
        Protected Sub OnCanGoBackChanged()
            RaiseEvent CanGoBackChanged(Me, EventArgs.Empty)
        End Sub

        Public Event CanGoForwardChanged As EventHandler
        Protected Sub OnCanGoForwardChanged()
            RaiseEvent CanGoForwardChanged(Me, EventArgs.Empty)
        End Sub

        Public Event CanFinishChanged As EventHandler
        Protected Sub OnCanFinishChanged()
            RaiseEvent CanFinishChanged(Me, EventArgs.Empty)
        End Sub

        Public Event ErrorMessage As EventHandler(Of ErrorMessageEventArgs)
        Protected Sub OnErrorMessage(ByVal e As ErrorMessageEventArgs)
            ' A missing args object throws before any handler runs, because the query methods read
            ' their answer back from it.
            If (e Is Nothing) Then Throw New ArgumentNullException("e")
            RaiseEvent ErrorMessage(Me, e)
        End Sub

        Public Event WarningMessage As EventHandler(Of WarningMessageEventArgs)
        Protected Sub OnWarningMessage(ByVal e As WarningMessageEventArgs)
            If (e Is Nothing) Then Throw New ArgumentNullException("e")
            RaiseEvent WarningMessage(Me, e)
        End Sub

        Public Event YesNoCancelMessage As EventHandler(Of YesNoCancelMessageEventArgs)
        Protected Sub OnYesNoCancelMessage(ByVal e As YesNoCancelMessageEventArgs)
            If (e Is Nothing) Then Throw New ArgumentNullException("e")
            RaiseEvent YesNoCancelMessage(Me, e)
        End Sub

        ''' <summary>
        ''' Occurs when the <see cref="Wizards.WizardBase">wizard</see> has
        ''' successfully completed, that is, is has gone through all steps,
        ''' has reached its last step, and has becomed finished (after a call to
        ''' the <see cref="Finish">Finish</see> method.
        ''' </summary>
        Public Event WizardFinished As EventHandler

        ''' <summary>
        ''' Raises the <see cref="WizardFinished"/> event.
        ''' </summary>
        Protected Sub OnWizardFinished()
            RaiseEvent WizardFinished(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Occurs when the <see cref="Wizards.WizardBase">wizard</see> gets
        ''' aborted after a call to the <see cref="Abort">Abort</see> method.
        ''' </summary>
        Public Event WizardAborted As EventHandler

        ''' <summary>
        ''' Raises the <see cref="WizardAborted"/> event.
        ''' </summary>
        Protected Sub OnWizardAborted()
            RaiseEvent WizardAborted(Me, EventArgs.Empty)
        End Sub

        Public Event CurrentStepTitleChanged As EventHandler

        ''' <summary>
        ''' Raises the <see cref="CurrentStepTitleChanged"/> event.
        ''' </summary>
        Protected Sub OnCurrentStepTitleChanged()
            RaiseEvent CurrentStepTitleChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' -1 means the wizard has not been invoked; Invoke relies on this.
        ''' </summary>
        Private myCurrentStepIndex As Integer = -1
        Private WithEvents myCurrentStep As WizardStepBase

        ''' <summary>
        ''' Abort is allowed until the current step says otherwise. CanAbort is copied from a
        ''' step on entering it and also changes when the current step raises CanAbortChanged. The
        ''' other flags stay False until the first step is entered.
        ''' </summary>
        Private myCanAbort As Boolean = True
        Private myCanGoBack As Boolean
        Private myCanGoForward As Boolean
        Private myCanFinish As Boolean

        Private _Steps As WizardStepBaseCollection = New WizardStepBaseCollection(False, Me)

        Private myIsFinished As Boolean
        Private myIsAborted As Boolean

        Private Sub SetCanAbort(ByVal value As Boolean)
            If (value <> myCanAbort) Then
                myCanAbort = value
                OnCanAbortChanged()
            End If
        End Sub

        Private Sub SetCanGoBack(ByVal value As Boolean)
            ' The first step can never go back, whatever the step reports, because there is
            ' nothing before index 0 to return to.
            value = (value AndAlso myCurrentStepIndex > 0)
            If (value <> myCanGoBack) Then
                myCanGoBack = value
                OnCanGoBackChanged()
            End If
        End Sub

        Private Sub SetCanGoForward(ByVal value As Boolean)
            If (value <> myCanGoForward) Then
                myCanGoForward = value
                OnCanGoForwardChanged()
            End If
        End Sub

        Private Sub SetCanFinish(ByVal value As Boolean)
            If (value <> myCanFinish) Then
                myCanFinish = value
                OnCanFinishChanged()
            End If
        End Sub

        Private Sub myCurrentStep_CanAbortChanged(ByVal sender As Object, ByVal e As EventArgs) _
         Handles myCurrentStep.CanAbortChanged
            ' The step's values pass through the setters, so the change events fire only on a real
            ' change and CanGoBack is still clamped at the first step.
            SetCanAbort(myCurrentStep.CanAbort)
        End Sub

        Private Sub myCurrentStep_CanGoBackChanged(ByVal sender As Object, ByVal e As EventArgs) _
         Handles myCurrentStep.CanGoBackChanged
            SetCanGoBack(myCurrentStep.CanGoBack)
        End Sub

        Private Sub myCurrentStep_CanGoForwardChanged(ByVal sender As Object, ByVal e As EventArgs) _
         Handles myCurrentStep.CanGoForwardChanged
            SetCanGoForward(myCurrentStep.CanGoForward)
        End Sub

        Private Sub myCurrentStep_CanFinishChanged(ByVal sender As Object, ByVal e As EventArgs) _
         Handles myCurrentStep.CanFinishChanged
            SetCanFinish(myCurrentStep.CanFinish)
        End Sub

        Private Sub myCurrentStep_ErrorMessage( _
         ByVal sender As Object, _
         ByVal e As ErrorMessageEventArgs) _
         Handles myCurrentStep.ErrorMessage
            ' The step's own event args object is passed on, so a subscriber of the wizard answers
            ' the step's prompt.
            OnErrorMessage(e)
        End Sub

        Private Sub myCurrentStep_WarningMessage( _
         ByVal sender As Object, _
         ByVal e As WarningMessageEventArgs) _
         Handles myCurrentStep.WarningMessage
            OnWarningMessage(e)
        End Sub

        Private Sub myCurrentStep_YesNoCancelMessage( _
         ByVal sender As Object, _
         ByVal e As YesNoCancelMessageEventArgs) _
         Handles myCurrentStep.YesNoCancelMessage
            OnYesNoCancelMessage(e)
        End Sub

        ''' <summary>
        ''' Initializes the instance.
        ''' </summary>
        ''' <param name="firstStep">Specifies the first step of the wizard.</param>
        Protected Sub New(ByVal firstStep As WizardStepBase)
            If (firstStep Is Nothing) Then Throw New ArgumentNullException("firstStep")
            Steps.Add(firstStep)
        End Sub

        ''' <summary>
        ''' Gets access to the wizards <see cref="WizardStepBaseCollection">collection</see>
        ''' of steps.
        ''' </summary>
        ''' <remarks>
        ''' Use this collection for adding all kinds of steps resp. sub wizards.
        ''' </remarks>
        Public ReadOnly Property Steps() As WizardStepBaseCollection
            Get
                Return _Steps
            End Get
        End Property

        ''' <summary>
        ''' Returns the topmost <see cref="WizardStepBase">wizard step</see>
        ''' of the specified type in the tree created from the <see cref="Steps"/> collection
        ''' in a preorder traversal.
        ''' </summary>
        ''' <typeparam name="T">Specifies the type of the step to retrieve.</typeparam>
        ''' <returns>Returns the first-level step of type <typeparamref name="T"/> from
        ''' the steps added directly to the <see cref="Steps"/> collection; 
        ''' or a first-level, second-level etc. step of type <typeparamref name="T"/>
        ''' from a sub wizard contained in the <see cref="Steps"/> collection.</returns>
        Public Function GetFirstStep(Of T As Class)() As T
            Return Steps.GetFirstStep(Of T)()
        End Function

        ''' <summary>
        ''' Returns the collection of all <see cref="WizardStepBase">wizard
        ''' steps</see> of the specified type in the tree created from the
        ''' <see cref="Steps"/> collection in a preorder traversal.
        ''' </summary>
        ''' <typeparam name="T">Specifies the type of the steps to retrieve.</typeparam>
        ''' <returns>Returns the collection of all steps of type <typeparamref name="T"/>
        ''' from the whole tree in a preorder traversal.</returns>
        Public Function GetAllSteps(Of T As Class)() As UniqueReferenceItemsCollection(Of T)
            Return Steps.GetAllSteps(Of T)()
        End Function

        ''' <summary>
        ''' Gets the index of the current step in the current step branch.
        ''' </summary>
        ''' <remarks>
        ''' <para>
        ''' For the RTM version only the index within a step branch is returned.
        ''' The appropriate hierarchic information is yet not being evaluated.
        ''' </para>
        ''' </remarks>
        Public ReadOnly Property CurrentStepIndex() As Integer
            Get
                Return myCurrentStepIndex
            End Get
        End Property

        ''' <summary>
        ''' Gets the current step contained as child collection in
        ''' the <see cref="Steps"/> collection.
        ''' </summary>
        ''' <remarks>
        ''' So, the current step must not be located at the first level.
        ''' It can also be part of a step branch in some sub wizard, for example.
        ''' </remarks>
        Public ReadOnly Property CurrentStep() As WizardStepBase
            Get
                Return myCurrentStep
            End Get
        End Property

        ''' <summary>
        ''' Invokes the wizard.
        ''' </summary>
        ''' <remarks>
        ''' This method must be called once, with exactly one step added,
        ''' before any operation with the <see cref="Wizards.WizardBase">wizard</see>
        ''' is carried out.
        ''' </remarks>
        Public Sub Invoke()
            ' The constructor adds the first step, so nothing else may be added to Steps before
            ' Invoke.
            If (Steps.Count <> 1) Then Throw _
                New InvalidOperationException( _
                 "Can only invoke a wizard with exactly one step added.")
            If (myCurrentStepIndex >= 0) Then Throw _
                New InvalidOperationException( _
                 "Cannot invoke an already invoked wizard.")
            ' An exception from the first step's initialization is caught inside GoForward and
            ' surfaces here only as a False result.
            If (Not GoForward()) Then Throw New WizardException( _
             "Cannot enter the first step.")
        End Sub

        ''' <summary>
        ''' Gets a value indicating whether the wizard can be aborted.
        ''' </summary>
        Public ReadOnly Property CanAbort() As Boolean
            Get
                Return myCanAbort
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether the wizard can go back to the
        ''' step preceding the current one.
        ''' </summary>
        ''' <remarks>
        ''' Note that the wizard's <see cref="GoBack"/> method ought not to be called
        ''' without verifying the CanGoBack property first.
        ''' </remarks>
        Public ReadOnly Property CanGoBack() As Boolean
            Get
                Return myCanGoBack
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether the wizard can go forward to the
        ''' next step.
        ''' </summary>
        ''' <remarks>
        ''' Note that the wizard's <see cref="GoForward"/> method ought not to be called
        ''' without verifying the CanGoForward property first.
        ''' </remarks>
        Public ReadOnly Property CanGoForward() As Boolean
            Get
                Return myCanGoForward
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether the wizard can be finished.
        ''' </summary>
        ''' <remarks>
        ''' Note that the wizard's <see cref="Finish"/> method ought not to be called
        ''' without verifying the CanFinish property first.
        ''' </remarks>
        Public ReadOnly Property CanFinish() As Boolean
            Get
                Return myCanFinish
            End Get
        End Property

        ''' <summary>
        ''' Goes back to the step preceding the current one.
        ''' </summary>
        ''' <returns>Returns True if back was successful; False otherwise.</returns>
        ''' <remarks>
        ''' Also check the <see cref="CanGoBack"/> property before calling this method.
        ''' </remarks>
        Public Function GoBack() As Boolean
            If (myCanGoBack) Then
                Me.OnGoingBack()

                ' The current step is always the last entry in Steps, so removing the last entry
                ' discards it. The previous step is entered again without InitializeStep. Going
                ' forward again asks it for a fresh next step and commits it again.
                Steps.RemoveAt(Steps.Count - 1)
                myCurrentStepIndex = Steps.Count - 1
                myCurrentStep = Steps(myCurrentStepIndex)

                Me.OnCurrentStepIndexChanged()
                Me.OnCurrentStepChanged()

                Me.SetCanAbort(myCurrentStep.CanAbort)
                Me.SetCanGoBack(myCurrentStep.CanGoBack)
                Me.SetCanGoForward(myCurrentStep.CanGoForward)
                Me.SetCanFinish(myCurrentStep.CanFinish)

                myCurrentStep.EnterStep()
                Me.OnCurrentStepEntered()
                myCurrentStep.CompleteEnteringStep()

                Me.OnGoneBack()

                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Goes forward to the next step.
        ''' </summary>
        ''' <returns>Returns True if forward was successful; False otherwise.</returns>
        ''' <remarks>
        ''' Also check the <see cref="CanGoForward"/> property before calling this method.
        ''' </remarks>
        Public Function GoForward() As Boolean
            ' AndAlso binds tighter than OrElse, so this reads "no current step, or (may go
            ' forward and the step commits)". On the first call from Invoke there is no current
            ' step, so neither CanGoForward nor CommitStep is checked.
            If (myCurrentStep Is Nothing OrElse myCanGoForward AndAlso myCurrentStep.CommitStep()) Then
                If (myCurrentStep IsNot Nothing) Then
                    myCurrentStep.CompleteCommit()
                End If

                Me.OnGoingForward()

                Dim previousStep As WizardStepBase = myCurrentStep
                Dim hasNewStep As Boolean
                Dim rolledBackStepCount As Integer

                ' Assigning myCurrentStep, a WithEvents field, moves all the step event handlers
                ' below to the assigned step. This happens for each candidate step in this loop.
                Do
                    If (myCurrentStep Is Nothing) Then
                        ' The first step is taken from the slot the constructor filled. The index
                        ' stays -1 here until the loop ends.
                        myCurrentStep = Steps(0)
                        hasNewStep = True
                    ElseIf (myCurrentStepIndex = Steps.Count - 1) Then
                        ' Every step appended here is counted so a failed initialization can
                        ' remove exactly these appended entries. In-place replacements reuse the
                        ' slot and are not counted.
                        Dim nextStep As WizardStepBase = myCurrentStep.GetNextStep()
                        If (nextStep Is Nothing) Then
                            myCurrentStep = Nothing
                            Exit Do
                        End If
                        myCurrentStep = Steps.Add(nextStep)
                        hasNewStep = True
                        rolledBackStepCount += 1
                    ElseIf (Not myCurrentStep.IsApplicable) Then
                        ' A step that is not applicable is replaced in the slot after the current
                        ' one by its own next step, so skipped steps never stay in Steps and
                        ' GoBack never lands on them. Example: current A at 0, B is added at 1 but
                        ' is not applicable, C overwrites slot 1 and becomes the candidate.
                        myCurrentStep = myCurrentStep.GetNextStep()
                        If (myCurrentStep Is Nothing) Then Exit Do
                        Steps(myCurrentStepIndex + 1) = myCurrentStep
                        hasNewStep = True
                    End If

                Loop Until myCurrentStep Is Nothing OrElse myCurrentStep.IsApplicable

                ' This is reached when GetNextStep yields Nothing. The previous step has already
                ' been committed at this point.
                If (myCurrentStep Is Nothing OrElse myCurrentStepIndex >= Steps.Count - 1) Then
                    Me.RollBackToPreviousStep(previousStep, rolledBackStepCount)
                    Throw New InvalidOperationException( _
                     "There is no next step to invoke.")
                End If

                ' The index moves only after a next step was found. Before the first step it goes
                ' from -1 to 0.
                myCurrentStepIndex += 1
                myCurrentStep = Steps(myCurrentStepIndex)
                Me.OnCurrentStepIndexChanged()
                Me.OnCurrentStepChanged()

                Dim successfullyEntered As Boolean
                If (hasNewStep) Then
                    Try
                        myCurrentStep.InitializeStep()
                        myCurrentStep.CompleteInitialization()
                        successfullyEntered = True
                    Catch ex As Exception
                        successfullyEntered = False
                        Utilities.Logging.Log(ex)

                        ' On a failed initialization the wizard returns to the previous step and
                        ' removes the appended steps. The previous step was already committed and
                        ' is not re-entered. The exception is logged and shown as an error
                        ' message, not rethrown, so GoForward returns False.
                        myCurrentStepIndex -= 1
                        Me.RollBackToPreviousStep(previousStep, rolledBackStepCount)
                        Me.OnCurrentStepIndexChanged()
                        Me.OnCurrentStepChanged()

                        Me.DisplayErrorMessage(ex.Message)
                    End Try
                End If

                If (successfullyEntered) Then
                    ' The flags are copied from the new step before EnterStep, so handlers of
                    ' CurrentStepEntered already see the new step's CanAbort, CanGoBack,
                    ' CanGoForward and CanFinish.
                    Me.SetCanAbort(myCurrentStep.CanAbort)
                    Me.SetCanGoBack(myCurrentStep.CanGoBack)
                    Me.SetCanGoForward(myCurrentStep.CanGoForward)
                    Me.SetCanFinish(myCurrentStep.CanFinish)

                    myCurrentStep.EnterStep()
                    Me.OnCurrentStepEntered()
                    myCurrentStep.CompleteEnteringStep()

                    Me.OnGoneForward()

                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Makes previousStep the current step again and removes the steps that GoForward appended
        ''' after it.
        ''' </summary>
        Private Sub RollBackToPreviousStep(ByVal previousStep As WizardStepBase, ByVal rolledBackStepCount As Integer)
            myCurrentStep = previousStep
            While rolledBackStepCount > 0
                Steps.RemoveAt(Steps.Count - 1)
                rolledBackStepCount -= 1
            End While
        End Sub

        ''' <summary>
        ''' Requests to abort the wizard.
        ''' </summary>
        ''' <remarks>
        ''' Note that the <see cref="WizardStepBase.AllowAbort"/> method
        ''' of the current step is called to get confirmation of the current step.
        ''' Also take a look at the <see cref="Wizards.WizardBase">wizard</see>'s
        ''' <see cref="CanAbort"/> property.
        ''' </remarks>
        Public Function RequestAbort() As Boolean
            If (Me.CanAbort) Then
                ' Before Invoke there is no step to ask, so aborting is allowed without
                ' confirmation.
                If (Me.CurrentStep Is Nothing) Then
                    Return True
                Else
                    ' The user is asked at most once, and only if some step in Steps wants
                    ' confirmation. A declined warning returns False without consulting the
                    ' current step.
                    If (Me.Steps.Where(Function(s) s.AskUserBeforeAborting()).FirstOrDefault() IsNot Nothing) Then
                        If (Not Me.QueryWarningMessage("Der Assistent ist noch nicht fertiggestellt. Möchten Sie wirklich abbrechen?")) Then
                            Return False
                        End If
                    End If

                    ' The current step has the last word even after the user confirmed.
                    Return Me.CurrentStep.AllowAbort()
                End If
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Finishes the wizard.
        ''' </summary>
        Public Function Finish() As Boolean
            ' A second call throws instead of returning False.
            If (myIsFinished) Then Throw New WizardException( _
             "The Finish method must not be called twice.")

            ' CanFinish is False until a step sets it, so an uninvoked wizard never dereferences a
            ' missing current step here.
            If (myCanFinish AndAlso myCurrentStep.CommitStep()) Then
                myCurrentStep.CompleteCommit()

                DoWork()

                ' The flag is set only after DoWork returns. If DoWork throws, IsFinished stays
                ' False and WizardFinished is not raised.
                myIsFinished = True

                Me.OnWizardFinished()
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Aborts the wizard.
        ''' </summary>
        ''' <returns>Returns True if abort was successful; False otherwise.</returns>
        Public Function Abort() As Boolean
            ' This checks only CanAbort and asks neither the steps nor the user; RequestAbort does
            ' that.
            If (myCanAbort) Then
                myIsAborted = True
                Me.OnWizardAborted()
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Gets a value indicating whether the wizard is finished already.
        ''' </summary>
        Public ReadOnly Property IsFinished() As Boolean
            Get
                Return myIsFinished
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether the wizard is aborted already.
        ''' </summary>
        Public ReadOnly Property IsAborted() As Boolean
            Get
                Return myIsAborted
            End Get
        End Property

        ''' <summary>
        ''' Displays an error message.
        ''' </summary>
        ''' <param name="message">The error message to be displayed.</param>
        Public Sub DisplayErrorMessage(ByVal message As String)
            Me.OnErrorMessage(New ErrorMessageEventArgs(message))
        End Sub

        ''' <summary>
        ''' Queries the calling user for a warning message.
        ''' </summary>
        ''' <param name="message">The warning message to be queried.</param>
        ''' <returns>Returns True if the message was accepted; False otherwise.</returns>
        Public Function QueryWarningMessage(ByVal message As String) As Boolean
            Dim args As New WarningMessageEventArgs(message)
            Me.OnWarningMessage(args)
            ' The answer is whatever a handler set on args. With no subscriber, RaiseEvent does
            ' nothing and the initial value of args comes back.
            Return args.IsAccepted
        End Function

        ''' <summary>
        ''' Queries the calling user for a yes-no-cancel message.
        ''' </summary>
        ''' <param name="message">The message to be queried.</param>
        ''' <returns>Returns the <see cref="YesNoCancelValue">user answer</see>.</returns>
        Public Function QueryYesNoCancelMessage(ByVal message As String) As YesNoCancelValue
            Dim args As New YesNoCancelMessageEventArgs(message)
            Me.OnYesNoCancelMessage(args)
            ' As with warnings, the answer is read back from args after all handlers ran.
            Return args.Answer
        End Function

        Private _Hints As HintBaseCollection = New HintBaseCollection(Me)

        ''' <summary>
        ''' Gets the <see cref="HintBaseCollection">collection of hints</see>
        ''' used for checking the intern object conditions and relationships.
        ''' </summary>
        ''' <remarks>
        ''' Use the <see cref="HintBaseCollection.Check">Check</see> method from
        ''' that collection to get checked.
        ''' </remarks>
        Public ReadOnly Property Hints() As HintBaseCollection Implements IHintable.Hints
            Get
                Return _Hints
            End Get
        End Property

        ''' <summary>
        ''' Performs a check calling the <see cref="HintBaseCollection.Check">Check</see>
        ''' method for the <see cref="Hints">hint collection</see>.
        ''' </summary>
        Public Overridable Sub Check() Implements ICheckable.Check
            Hints.Check()
        End Sub

        Friend Sub RaiseCurrentStepTitleChanged()
            OnCurrentStepTitleChanged()
        End Sub

        Public ReadOnly Property CurrentStepTitle As String
            Get
                ' Before Invoke there is no current step, so the wizard's own title is shown.
                If (Me.Steps.Count = 0 OrElse Me.CurrentStep Is Nothing) Then
                    Return Me.Title
                Else
                    Return Me.CurrentStep.StepTitle
                End If
            End Get
        End Property
    End Class
End Namespace
