Option Strict On
Imports System.ComponentModel
Imports MiraRex.ApplicationCreator.Wizards


Namespace Wizards


  ''' <summary>
  ''' Display any error message.
  ''' </summary>
  ''' <remarks>
  ''' Note, however, that any error message results in the <see cref="WizardStepBase.CommittingEventArgs.MayCommit"/>
  ''' property of the <see cref="WizardStepBase.CommittingEventArgs"/> belonging to the
  ''' <see cref="WizardStepBase.Committing"/> event to be set to <b>False</b>. So any registered
  ''' <see cref="WizardStepBase.Committing"/> event handler that displays an error or warning message, must NOT
  ''' set <see cref="WizardStepBase.CommittingEventArgs.MayCommit"/> to <b>True</b> (unless the commit may
  ''' proceed).
  ''' </remarks>
  Public Class ErrorMessageEventArgs : Inherits EventArgs

    Public Sub New(message As String)
      ' Field is optional, but the message is not: a null message fails here, before any event is
      ' raised.
      If (message Is Nothing) Then Throw New ArgumentNullException("message")
      Me.Message = message
    End Sub

    Public Sub New(message As String, field As Field)
      If (message Is Nothing) Then Throw New ArgumentNullException("message")
      Me.Message = message
      Me.Field = field
    End Sub

    Public ReadOnly Property Message() As String

    Public ReadOnly Property Field() As Field


  End Class

  ''' <summary>
  ''' Display and query a warning.
  ''' </summary>
  ''' <remarks>
  ''' The message handler may turn <see cref="IsAccepted"/> to false in order to abort committing
  ''' the current wizard step. In that case, however, <see cref="WizardStepBase.Committing"/>
  ''' event handlers must set <see cref="WizardStepBase.CommittingEventArgs.MayCommit"/>
  ''' to <b>False</b>.</remarks>
  Public Class WarningMessageEventArgs : Inherits ErrorMessageEventArgs

    Public Sub New(message As String)
      MyBase.New(message)
      ' With no handler attached, or one that leaves it alone, the warning counts as accepted.
      IsAccepted = True
    End Sub

    Public Sub New(message As String, field As Field)
      MyBase.New(message, field)
      IsAccepted = True
    End Sub

    Public Property IsAccepted As Boolean

  End Class

  Public Class YesNoCancelMessageEventArgs : Inherits ErrorMessageEventArgs

    Public Sub New(message As String)
      MyBase.New(message)
      ' If no handler answers, the query resolves to Cancel.
      MyAnswer = YesNoCancelValue.Cancel
    End Sub

    Public Property Answer As YesNoCancelValue
      Get
        Return MyAnswer
      End Get
      Set(value As YesNoCancelValue)
        MyAnswer = value
      End Set
    End Property
    Private MyAnswer As YesNoCancelValue
 
  End Class
   
  ''' <summary>
  ''' Base for wizard steps. Navigation flags raise their Changed events only through the protected
  ''' setters, so derived steps drive the buttons by assigning CanGoBack, CanGoForward, CanFinish
  ''' and CanAbort.
  ''' </summary>
  Public MustInherit Class WizardStepBase
    Inherits ParentedNamedObject(Of WizardBase)
    Implements IHintable

    Protected Sub New(ByVal name As String)
      MyBase.New(name)
    End Sub

    Protected ReadOnly Property UnitTestTransaction As System.Data.IDbTransaction
      Get
        ' Nothing unless the owning wizard implements IUnitTestTransacted.
        Dim test = TryCast(Parent, IUnitTestTransacted)
        If test Is Nothing Then
          Return Nothing
        Else
          Return test.UnitTestTransaction
        End If
      End Get
    End Property

    ''' <summary>
    ''' Flag designting whether the user may go back to the previous step.
    ''' </summary>
    Public Property CanGoBack As Boolean
      Get
        Return MyCanGoBack
      End Get
      Protected Set(ByVal value As Boolean)
        ' Xor on two Booleans is True only when they differ, so CanGoBackChanged is raised on a
        ' real change only.
        If value Xor MyCanGoBack Then
          MyCanGoBack = value
          OnCanGoBackChanged()
        End If
      End Set
    End Property
    ''' <summary>
    ''' Back and Abort start enabled, while Forward and Finish start disabled until a step enables
    ''' them.
    ''' </summary>
    Private MyCanGoBack As Boolean = True

    Public Property CanGoForward As Boolean
      Get
        Return MyCanGoForward
      End Get
      Protected Set(ByVal value As Boolean)
        If value Xor MyCanGoForward Then
          MyCanGoForward = value
          OnCanGoForwardChanged()
        End If
      End Set
    End Property
    Private MyCanGoForward As Boolean

    Public Property CanFinish As Boolean
      Get
        Return MyCanFinish
      End Get
      Protected Set(ByVal value As Boolean)
        If value Xor MyCanFinish Then
          MyCanFinish = value
          OnCanFinishChanged()
        End If
      End Set
    End Property
    Private MyCanFinish As Boolean

    Public Property CanAbort As Boolean
      Get
        Return MyCanAbort
      End Get
      Protected Set(ByVal value As Boolean)
        ' Unlike the other flags, this fires even when the value is unchanged, as long as the
        ' wizard's own CanAbort differs. Setting the current value again re-raises CanAbortChanged
        ' so listeners can pull the wizard back in line. AndAlso binds tighter than OrElse, so a
        ' missing Parent only disables the second test.
        If value <> MyCanAbort OrElse Parent IsNot Nothing AndAlso Parent.CanAbort <> value Then
          MyCanAbort = value
          OnCanAbortChanged()
        End If
      End Set
    End Property
    Private MyCanAbort As Boolean = True

    Protected Sub OnCanAbortChanged()
      RaiseEvent CanAbortChanged(Me, EventArgs.Empty)
    End Sub

    Public Event CanAbortChanged As EventHandler

    Protected Sub OnCanGoBackChanged()
      RaiseEvent CanGoBackChanged(Me, EventArgs.Empty)
    End Sub

    Public Event CanGoBackChanged As EventHandler

    Protected Sub OnCanGoForwardChanged()
      RaiseEvent CanGoForwardChanged(Me, EventArgs.Empty)
    End Sub

    Public Event CanGoForwardChanged As EventHandler

    Protected Sub OnCanFinishChanged()
      RaiseEvent CanFinishChanged(Me, EventArgs.Empty)
    End Sub

    Public Event CanFinishChanged As EventHandler

    ''' <summary>
    ''' Initialize the step before being entered.
    ''' </summary>
    ''' <remarks>
    ''' The default implementation does nothing.
    ''' </remarks>
    Public Overridable Sub InitializeStep()
    End Sub

    ''' <summary>
    ''' Complete the initialization of the entire wizard.
    ''' </summary>
    ''' <remarks>
    ''' The default implementation does nothing.
    ''' </remarks>
    Public Overridable Sub CompleteInitialization()
    End Sub

    ''' <summary>
    ''' Query if the current step is applicable.
    ''' </summary>
    ''' <value>True if the current step is applicable, </value>
    ''' <remarks>
    ''' The default implementation always returns <B>True</b>.
    ''' </remarks>
    Public Overridable ReadOnly Property IsApplicable As Boolean
      Get
        Return True
      End Get
    End Property

    ''' <summary>
    ''' Initialize the step when entered.
    ''' </summary>
    Public Overridable Sub EnterStep()
      ' Derived overrides should call the base so that errors left from an earlier visit are
      ' cleared on entry.
      OnResetErrors()
    End Sub

    ''' <summary>
    ''' Complete initialization of the step when entered.
    ''' </summary>
    ''' <remarks>
    ''' The default implementation does nothing.
    ''' </remarks>
    Public Overridable Sub CompleteEnteringStep()
    End Sub

    Public Overridable Function CommitStep() As Boolean
      ' Both messages are cleared before Committing is raised, so afterwards they hold only what
      ' this commit issued. Messages shown outside a commit stay until the next commit.
      myLastCommitErrorMessage = String.Empty
      myLastCommitWarningMessage = String.Empty
      OnResetErrors()
      Dim e As New CommittingEventArgs
      OnCommitting(e)
      ' MayCommit starts True, so with no handlers attached, or none vetoing, the commit succeeds.
      ' Any handler may set it to False; later handlers see and can overwrite that value.
      Return e.MayCommit
    End Function

    Public Overridable Sub CompleteCommit()

    End Sub

#Region "Aborting the wizard"

    ''' <summary>
    ''' Query whether the user may abort the wizard.
    ''' </summary>
    ''' <returns>Return <b>True</b> if the user may abort. Return <b>False</b> prevent aborting.</returns>
    Public Overridable Function AllowAbort() As Boolean
      Return True
    End Function

    ''' <summary>
    ''' Check whether wo ask the user before aborting.
    ''' </summary>
    ''' <returns>Returns True to cause the wizard to ask the user if he really wants to abort.</returns>
    Public Overridable Function AskUserBeforeAborting() As Boolean
      Return False
    End Function

#End Region

    ''' <summary>
    ''' Fetch the next step.
    ''' </summary>
    Public Overridable Function GetNextStep() As WizardStepBase
      Return Nothing
    End Function

    Public Event Committing As EventHandler(Of CommittingEventArgs)

    Protected Sub OnCommitting(e As CommittingEventArgs)
      If e Is Nothing Then Throw New ArgumentNullException("e")
      RaiseEvent Committing(Me, e)
    End Sub

    Public Class CommittingEventArgs : Inherits EventArgs

      Public Property MayCommit As Boolean = True

    End Class


#Region "Display Of Error Messages"

    Public Sub DisplayErrorMessage(ByVal message As String)
      OnErrorMessage(New ErrorMessageEventArgs(message))
    End Sub

    Public Sub DisplayErrorMessage(field As Field, ByVal message As String)
      OnErrorMessage(New ErrorMessageEventArgs(message, field))
    End Sub

    ''' <summary>
    ''' This overload runs only when arguments follow the text, because the plain String overload
    ''' wins otherwise. Here braces must be valid placeholders or doubled, or String.Format throws
    ''' FormatException.
    ''' </summary>
    Public Sub DisplayErrorMessage(ByVal format As String, ParamArray args() As Object)
      If (format Is Nothing) Then Throw New System.ArgumentNullException("format")
      DisplayErrorMessage(String.Format(format, args))
    End Sub

    Public Sub DisplayErrorMessage(field As Field, ByVal format As String, ParamArray args() As Object)
      If (format Is Nothing) Then Throw New System.ArgumentNullException("format")
      DisplayErrorMessage(field, String.Format(format, args))
    End Sub

    ''' <summary>
    ''' Returns the error message issued by the most recent commit operation.
    ''' </summary>
    ''' <remarks>
    ''' If not issued, this property returns an empty string.
    ''' </remarks>
    Public ReadOnly Property LastCommitErrorMessage As String
      Get
          Return Me.myLastCommitErrorMessage
      End Get
    End Property
    Private myLastCommitErrorMessage As String = String.Empty

    Protected Sub OnErrorMessage(e As ErrorMessageEventArgs)
      If (e Is Nothing) Then Throw New System.ArgumentNullException("e")
      ' Recorded before handlers run, so LastCommitErrorMessage holds the message even if a
      ' handler throws.
      myLastCommitErrorMessage = e.Message
      RaiseEvent ErrorMessage(Me, e)
    End Sub

    Public Event ErrorMessage As EventHandler(Of ErrorMessageEventArgs)

#End Region

#Region "Warning Messages"

    Public Function QueryWarningMessage(message As String) As Boolean
      Dim e As New WarningMessageEventArgs(message)
      OnWarningMessage(e)
      Return e.IsAccepted
    End Function

    Public Function QueryWarningMessage(format As String, ParamArray args() As Object) As Boolean
      If (format Is Nothing) Then Throw New System.ArgumentNullException("format")
      Return QueryWarningMessage(String.Format(format, args))
    End Function

    Public Function QueryWarningMessage(field As Field, message As String) As Boolean
      Dim e As New WarningMessageEventArgs(message, field)
      OnWarningMessage(e)
      Return e.IsAccepted
    End Function

    Public Function QueryWarningMessage(field As Field, format As String, ParamArray args() As Object) As Boolean
      If (format Is Nothing) Then Throw New System.ArgumentNullException("format")
      Return QueryWarningMessage(field, String.Format(format, args))
    End Function

    ''' <summary>
    ''' Returns the warning message issued by the most recent commit operation.
    ''' </summary>
    ''' <remarks>
    ''' If not issued, this property returns an empty string.
    ''' </remarks>
    Public ReadOnly Property LastCommitWarningMessage As String
      Get
        Return myLastCommitWarningMessage
      End Get
    End Property
    Private myLastCommitWarningMessage As String = String.Empty

    Protected Sub OnWarningMessage(e As WarningMessageEventArgs)
      If (e Is Nothing) Then Throw New System.ArgumentNullException("e")
      ' Only the latest warning is kept. Two warnings in one commit leave just the second.
      myLastCommitWarningMessage = e.Message
      RaiseEvent WarningMessage(Me, e)
    End Sub

    Public Event WarningMessage As EventHandler(Of WarningMessageEventArgs)

#End Region

#Region "Resetting Errors"
 
    Protected Sub OnResetErrors()
      RaiseEvent ResetErrors(Me, EventArgs.Empty)
    End Sub

    Public Event ResetErrors As EventHandler

#End Region

#Region "Yes/No/Cancel"

    Public Function QueryYesNoCancelMessage(message As String) As YesNoCancelValue
      Dim e As New YesNoCancelMessageEventArgs(message)
      OnYesNoCancelMessage(e)
      Return e.Answer
    End Function


    Public Function QueryYesNoCancelMessage(format As String, ParamArray args() As Object) As YesNoCancelValue
      If (format Is Nothing) Then Throw New System.ArgumentNullException("format")
      Return QueryYesNoCancelMessage(String.Format(format, args))
    End Function

    Protected Sub OnYesNoCancelMessage(e As YesNoCancelMessageEventArgs)
      If (e Is Nothing) Then Throw New System.ArgumentNullException("e")
      RaiseEvent YesNoCancelMessage(Me, e)
    End Sub

    Public Event YesNoCancelMessage As EventHandler(Of YesNoCancelMessageEventArgs)


#End Region

   Public ReadOnly Property Hints As HintBaseCollection Implements IHintable.Hints
      Get
        Return MyStepHints
      End Get
    End Property
    Private ReadOnly MyStepHints As New HintBaseCollection(Me)

    ''' <summary>
    ''' This step's preceding step or <b>Nothing</b> there is no previous step.
    ''' </summary>
    ''' <remarks>
    ''' This property is usually invoked no earlier than as from <C>InitializeStep</C> block or
    ''' later.
    ''' </remarks>
    Public ReadOnly Property PreviousStep() As WizardStepBase
      Get
        If Parent IsNot Nothing Then
          ' IndexOf returns -1 when this step is not in Steps, and 0 for the first step; both give
          ' Nothing. For example, index 2 returns Steps(1).
          Dim MyIndex As Integer = Parent.Steps.IndexOf(Me)
          If MyIndex > 0 Then
            Return Parent.Steps(MyIndex - 1)
          End If
        End If
        Return Nothing
      End Get
    End Property


    Public Property StepTitle() As String
      Get
        ' An empty own title falls back to the previous step's title, which may fall back further,
        ' ending at the wizard's Title. That end point needs Parent to be set. Each level repeats
        ' the IndexOf search, so a deep chain of untitled steps costs quadratic lookups.
        If MyStepTitle.Length > 0 Then
          Return MyStepTitle
        ElseIf PreviousStep Is Nothing Then
          Return Parent.Title
        Else
          Return PreviousStep.StepTitle
        End If
      End Get
      Protected Set(value As String)
        ' Nothing is stored as an empty string, so the getter's Length check never sees Nothing
        ' and "untitled" means empty.
        If value Is Nothing Then value = String.Empty
        If value <> MyStepTitle Then
          MyStepTitle = value
          OnStepTitleChanged()
        End If
      End Set
    End Property
    Private MyStepTitle As String = String.Empty


    Protected Sub OnStepTitleChanged()
      RaiseEvent StepTitleChanged(Me, EventArgs.Empty)
    End Sub


    Public Event StepTitleChanged As EventHandler

  End Class

  Public MustInherit Class DataWizardStepBase(Of TData) : Inherits WizardStepBase

    Protected Sub New(ByVal name As String)
      MyBase.New(name)
    End Sub

    Protected Sub New(ByVal name As String, ByVal data As TData)
      MyBase.New(name)
      ' With the name-only constructor, Data keeps the default of TData until assigned.
      myData = data
    End Sub

    Public Overridable Property Data() As TData
      Get
        Return MyData
      End Get
      Set(ByVal value As TData)
        MyData = value
      End Set
    End Property
    Private myData As TData

  End Class

End Namespace
