' Carries the request for one data control and receives the result. The caller fixes the field,
' whether it is editable and whether it is a detail reference at construction. Creators then fill
' in the control, labelling, anchoring, shortcut and sizing options before the result goes back
' through ControlCreatorCollection. Some setters guard their rules: Editable can only be lowered,
' the Explicit size styles are entered only through ExplicitWidth and ExplicitHeight, and Control
' must implement IDataControl.
Imports MiraRex.Utilities
Imports MiraRex.ApplicationCreator.FieldTypes

Public Class ControlCreatorInfo

    Private myField As Field
    Private myEditable As Boolean
    Private myIsDetailReferenceField As Boolean
    Private myControl As Control
    Private myAddLabel As Boolean
    Private myAnchorRight As Boolean
    Private myAddShortcut As Boolean
    Private myAddSubControlShortcuts As Boolean
    ''' <summary>
    ''' Both sizing styles start as Control, and both explicit sizes start at 0.
    ''' </summary>
    Private myWidthStyle As SizeStyle = SizeStyle.Control
    Private myHeightStyle As SizeStyle = SizeStyle.Control
    Private myExplicitWidth As Integer
    Private myExplicitHeight As Integer
    Private myBoundProperty As String = String.Empty
    Private myUsage As ControlUsage
    Private myAssumeNoPrecedingLabels As Boolean

    Public Enum SizeStyle
        Control
        Maximum
        Explicit
    End Enum

    Public Sub New(ByVal field As Field, ByVal editable As Boolean, ByVal isDetailReferenceField As Boolean, ByVal assumeNoPrecedingLabels As Boolean)
        MyBase.New()
        If field Is Nothing Then Throw New ArgumentNullException("field")
        ' A detail reference field is display-only, so it cannot also be editable, and only a
        ' ReferenceField can be one.
        If isDetailReferenceField And editable Then Throw New ArgumentException("editable und isDetailReferenceField können nicht beide gesetzt sein.")
        If isDetailReferenceField AndAlso Not TypeOf (field) Is ReferenceField Then Throw New ArgumentException("isDetilsReferenceField kann nur bei ReferenceField-Feldern gesetzt sein.")
        myField = field
        myEditable = editable
        myIsDetailReferenceField = isDetailReferenceField
        myAssumeNoPrecedingLabels = assumeNoPrecedingLabels
    End Sub

    ''' <summary>
    ''' This constructor never makes a detail reference, so only the null check applies.
    ''' </summary>
    Public Sub New(ByVal field As Field, ByVal editable As Boolean, ByVal assumeNoPrecedingLabels As Boolean)
        MyBase.New()
        If field Is Nothing Then Throw New ArgumentNullException("field")
        myField = field
        myEditable = editable
        myIsDetailReferenceField = False
        myAssumeNoPrecedingLabels = assumeNoPrecedingLabels
    End Sub

    Public ReadOnly Property AssumeNoPrecedingLabels As Boolean
        Get
            Return myAssumeNoPrecedingLabels
        End Get
    End Property

    Public ReadOnly Property Field As Field
        Get
            Return myField
        End Get
    End Property

    Public Property Editable As Boolean
        Get
            Return myEditable
        End Get
        Set(ByVal value As Boolean)
            ' A creator may make a field read-only but never editable again; setting True while
            ' already True is allowed.
            If value And Not myEditable Then Throw New InvalidOperationException("Editable kann nicht von False auf True gesetzt werden.")
            myEditable = value
        End Set
    End Property

    Public ReadOnly Property IsDetailReferenceField As Boolean
        Get
            Return myIsDetailReferenceField
        End Get
    End Property

    Public Property Control As Control
        Get
            Return myControl
        End Get
        Set(ByVal value As Control)
            ' Nothing is rejected as well, because TypeOf Nothing Is IDataControl is False. Once a
            ' control is set, it can only be replaced, never cleared.
            If Not TypeOf (value) Is IDataControl Then Throw New InvalidOperationException("Control muss IDataControl implementieren")
            myControl = value
        End Set
    End Property

    Public Property AddLabel As Boolean
        Get
            Return myAddLabel
        End Get
        Set(ByVal value As Boolean)
            myAddLabel = value
        End Set
    End Property

    Public Property AnchorRight As Boolean
        Get
            Return myAnchorRight
        End Get
        Set(ByVal value As Boolean)
            myAnchorRight = value
        End Set
    End Property

    Public Property AddShortcut As Boolean
        Get
            Return myAddShortcut
        End Get
        Set(ByVal value As Boolean)
            myAddShortcut = value
        End Set
    End Property

    Public Property AddSubControlShortcuts As Boolean
        Get
            Return myAddSubControlShortcuts
        End Get
        Set(ByVal value As Boolean)
            myAddSubControlShortcuts = value
        End Set
    End Property

    Public Property WidthStyle As SizeStyle
        Get
            Return myWidthStyle
        End Get
        Set(ByVal value As SizeStyle)
            ' Explicit can only be entered through ExplicitWidth. Setting Explicit while already
            ' Explicit is allowed, and switching away keeps the stored width.
            If value = SizeStyle.Explicit And (myWidthStyle <> SizeStyle.Explicit) Then Throw New InvalidOperationException("WidthStyle kann nicht auf Explicit gesetzt werden; verwenden Sie dazu die ExplicitWidth-Eigenschaft.")
            myWidthStyle = value
        End Set
    End Property

    Public Property HeightStyle As SizeStyle
        Get
            Return myHeightStyle
        End Get
        Set(ByVal value As SizeStyle)
            If value = SizeStyle.Explicit And (myHeightStyle <> SizeStyle.Explicit) Then Throw New InvalidOperationException("HeightStyle kann nicht auf Explicit gesetzt werden; verwenden Sie dazu die ExplicitHeight-Eigenschaft.")
            myHeightStyle = value
        End Set
    End Property

    Public Property ExplicitWidth As Integer
        Get
            If myExplicitWidth < 0 Then
                Return myControl.Width
            Else
                Return myExplicitWidth
            End If
        End Get
        Set(ByVal value As Integer)
            ' Assigning a width also switches the style. For example, ExplicitWidth = 200 leaves
            ' WidthStyle at Explicit with a width of 200.
            If value < 0 Then Throw New ArgumentOutOfRangeException("ExplicitWidth darf nicht negativ sein.")
            myExplicitWidth = value
            myWidthStyle = SizeStyle.Explicit
        End Set
    End Property

    Public Property ExplicitHeight As Integer
        Get
            If myExplicitHeight < 0 Then
                Return myControl.Height
            Else
                Return myExplicitHeight
            End If
        End Get
        Set(ByVal value As Integer)
            ' Works like ExplicitWidth: a negative value throws, and any valid value switches
            ' HeightStyle to Explicit.
            If value < 0 Then Throw New ArgumentOutOfRangeException("ExplicitHeight darf nicht negativ sein.")
            myExplicitHeight = value
            myHeightStyle = SizeStyle.Explicit
        End Set
    End Property

    Public Property BoundProperty As String
        Get
            Return myBoundProperty
        End Get
        Set(ByVal value As String)
            ' Nothing is stored as an empty string, so readers never see Nothing.
            If value Is Nothing Then
                myBoundProperty = String.Empty
            Else
                myBoundProperty = value
            End If
        End Set
    End Property

    Public Property Usage As ControlUsage
        Get
            Return myUsage
        End Get
        Set(ByVal value As ControlUsage)
            myUsage = value
        End Set
    End Property
End Class
