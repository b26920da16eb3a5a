Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.ApplicationCreator.WinForms.Hints

''' <summary>
''' Shows the outgoing comment (the note that came with the planning file, read-only) and lets the
''' user edit the incoming comment (the answer that goes back with the file). After the wizard is
''' finished, IncomingComment holds the edited answer.
''' </summary>
Public Class EditCommentsWizard
    Inherits WizardBase

    ''' <summary>
    ''' Single wizard step that holds both comments; the wizard's DoWork reads the edited answer
    ''' back through this step's IncomingComment property.
    ''' </summary>
    Private Class CommentsStep
        Inherits FieldValuePairWizardStep

        Private ReadOnly myOutgoingComment As String
        Private ReadOnly myIncomingComment As String
        ''' <summary>
        ''' Kept as a field so IncomingComment can read the user's value later; it stays Nothing
        ''' until InitializeStep has run.
        ''' </summary>
        Private myIncomingCommentField As StringField

        Friend Sub New(ByVal outgoingComment As String, ByVal incomingComment As String)
            MyBase.New("Hinweise")
            myOutgoingComment = outgoingComment
            myIncomingComment = incomingComment
        End Sub

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            FriendlyName = "Hinweise"
            Description = "Hinweise zu dieser Ansatzerfassung und Ihre Antwort darauf:"

            Dim outgoingCommentField As New StringField("OutgoingComment", True, 0, Integer.MaxValue)
            outgoingCommentField.FriendlyName = "Hinweis"
            ' Shown but not editable, so the incoming comment is the only value the user can
            ' change in this step.
            outgoingCommentField.UserInterface = Field.UserInterfaceOption.VisibleReadOnly
            outgoingCommentField.Hints.Add(New StringFieldLayoutHint(6, True, False, True))
            Data.Add(outgoingCommentField, myOutgoingComment)

            myIncomingCommentField = New StringField("IncomingComment", True, 0, Integer.MaxValue)
            myIncomingCommentField.FriendlyName = "Ihre Antwort"
            myIncomingCommentField.Hints.Add(New StringFieldLayoutHint(6, True, False, True))
            Data.Add(myIncomingCommentField, myIncomingComment)

            ' This is the only step the wizard is built with, so finishing has to be allowed here.
            CanFinish = True
        End Sub

        Friend ReadOnly Property IncomingComment() As String
            Get
                ' Reads the current value of the answer field, with String.Empty passed as the
                ' default.
                Return FieldValueTyped(Of String)(myIncomingCommentField, String.Empty)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Starts as the constructor's incomingComment, so the property returns the original answer
    ''' until DoWork copies the edited one in.
    ''' </summary>
    Private myIncomingComment As String

    Public Sub New(ByVal outgoingComment As String, ByVal incomingComment As String)
        MyBase.New(New CommentsStep(outgoingComment, incomingComment))
        myIncomingComment = incomingComment
    End Sub

    Protected Overrides Sub DoWork()
        ' GetFirstStep finds the CommentsStep because it is the only step passed to the base
        ' constructor.
        myIncomingComment = GetFirstStep(Of CommentsStep)().IncomingComment
    End Sub

    Public Overrides ReadOnly Property Title() As String
        Get
            Return "Hinweise"
        End Get
    End Property

    ''' <summary>The incoming comment, as edited once the wizard is finished.</summary>
    Public ReadOnly Property IncomingComment() As String
        Get
            Return myIncomingComment
        End Get
    End Property

End Class
