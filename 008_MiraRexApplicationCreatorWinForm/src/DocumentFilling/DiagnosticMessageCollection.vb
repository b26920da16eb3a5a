Imports MiraRex.Utilities.Collections

Namespace DocumentFilling

    ''' <summary>
    ''' Represents a sequence of <see cref="DiagnosticMessage"/> objects.
    ''' </summary>
    Public Class DiagnosticMessageCollection
        Inherits NonNullItemsCollection(Of DiagnosticMessage)

        ''' <summary>
        ''' Adds a new start event with the specified text to the <see cref="DiagnosticMessageCollection"/>.
        ''' </summary>
        ''' <param name="text">The text of the message.</param>
        Public Sub Start(text As String)
            ' Messages are kept in the order they are added. A Start and its Finish bracket the
            ' messages recorded between them.
            MyBase.Add(New DiagnosticMessage(DiagnosticMessageAction.Start, text))
        End Sub

        ''' <summary>
        ''' Adds a new message with the specified text to the <see cref="DiagnosticMessageCollection"/>.
        ''' </summary>
        ''' <param name="text">The text of the message.</param>
        Public Sub Message(text As String)
            ' A Nothing text throws ArgumentNullException from the DiagnosticMessage constructor.
            MyBase.Add(New DiagnosticMessage(DiagnosticMessageAction.Message, text))
        End Sub

        ''' <summary>
        ''' Adds a new finish event with the specified text to the <see cref="DiagnosticMessageCollection"/>.
        ''' </summary>
        ''' <param name="text">The text of the message.</param>
        Public Sub Finish(text As String)
            MyBase.Add(New DiagnosticMessage(DiagnosticMessageAction.Finish, text))
        End Sub

    End Class

End Namespace
