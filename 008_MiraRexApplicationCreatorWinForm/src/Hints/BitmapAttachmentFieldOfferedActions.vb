' Bit flags for the actions offered on a bitmap attachment field, combined with Or.
Namespace Hints
<Flags()> _
Public Enum BitmapAttachmentFieldOfferedActions
    None = 0
    Clear = 1
    Copy = 2
    Paste = 4
    Import = 8
    Save = 16
    Preview = 32
    RotateLeft = 64
    RotateRight = 128
    Launch = 256
    Edit = 512
    Explorer = 1024
    Screenshot = 2048
    DragAndDrop = 4096
    ''' <summary>
    ''' 6143 is All (8191) minus Screenshot (2048), so it holds every flag except Screenshot.
    ''' </summary>
    AllButScreenshot = 6143
    All = 8191
End Enum
End Namespace
