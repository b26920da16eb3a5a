' Shows an image in a window that takes the image's size and stores its appearance under a key for
' each purpose.
Imports MiraRex.ApplicationCreator.FieldTypes

Public Class BitmapAttachmentPreviewWindow

    Private myPersistenceKey As String = String.Empty

    Protected Overrides ReadOnly Property PersistedAppearanceKey As String
        Get
            ' Windows with different PersistenceKey values keep separate saved appearances; a
            ' Nothing key is stored as empty.
            Return Me.ToString & "-" & myPersistenceKey
        End Get
    End Property

    Public Property PersistenceKey As String
        Get
            Return myPersistenceKey
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                myPersistenceKey = String.Empty
            Else
                myPersistenceKey = value
            End If
        End Set
    End Property

    Public Property Image As Image
        Get
            Return CPictureBox.Image
        End Get
        Set(ByVal value As Image)
            Me.CPictureBox.Image = value
            If value IsNot Nothing Then
                ' The client area first takes the image size and is then shrunk to fit the
                ' available space; a Nothing image leaves the size unchanged.
                MyBase.ClientSize = value.Size
                TrimWindowToAvailableSpace(Me)
            End If
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
End Class
