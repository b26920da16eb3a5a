Namespace DocumentFilling

    ''' <summary>
    ''' Represents a message with diagnostic data that may be recorded by a <see cref="DocumentFiller">DocumentFiller</see>.
    ''' </summary>
    Public Class DiagnosticMessage

        ''' <summary>
        ''' Initializes a new instance of the <see cref="DiagnosticMessage"/> class with the specified action and text.
        ''' </summary>
        ''' <param name="action">The <see cref="DiagnosticMessageAction"/> for the <see cref="DiagnosticMessage"/>.</param>
        ''' <param name="text">The text of the <see cref="DiagnosticMessage"/>.</param>
        Public Sub New(action As DiagnosticMessageAction, text As String)
            ' Only Nothing is rejected, so an empty text is allowed. Action and Text cannot change
            ' after construction.
            If text Is Nothing Then Throw New ArgumentNullException("text")
            Me._Action = action
            Me._Text = text
        End Sub

        ''' <summary>
        ''' Gets the <see cref="DiagnosticMessageAction"/> for the <see cref="DiagnosticMessage"/>.
        ''' </summary>
        Public ReadOnly Property Action() As DiagnosticMessageAction

        ''' <summary>
        ''' Gets the text of the <see cref="DiagnosticMessage"/>.
        ''' </summary>
        Public ReadOnly Property Text() As String

    End Class

End Namespace
