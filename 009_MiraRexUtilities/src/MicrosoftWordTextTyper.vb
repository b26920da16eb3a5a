''' <summary>
''' Attaches through late binding to an already running Word instance. GetObject without a path
''' throws if none is running.
''' </summary>
Public Class MicrosoftWordTextTyper
    Implements IDisposable

    ''' <summary>
    ''' Word treats a vertical tab as a line break inside the current paragraph.
    ''' </summary>
    Public Const NewLineInsideOfParagraph As Char = ControlChars.VerticalTab
    Private myWordApplication As Object

    Public Sub New()
        MyBase.New()
        myWordApplication = GetObject(, "Word.Application")
    End Sub

    Public Sub TypeText(ByVal text As String)
        If Not String.IsNullOrEmpty(text) Then
            ' Brings Word to the front so the text goes to its current selection. Null or
            ' empty text does nothing.
            myWordApplication.Activate()
            If myWordApplication.Selection IsNot Nothing Then
                myWordApplication.Selection.TypeText(text)
            End If
        End If
    End Sub

#Region " IDisposable Support "
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If

            ' Only drops the reference; Word itself keeps running.
            myWordApplication = Nothing
        End If
        Me.disposedValue = True
    End Sub

    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
