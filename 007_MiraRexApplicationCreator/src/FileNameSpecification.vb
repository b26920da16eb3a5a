' Describes one file-dialog filter entry as a pattern plus a display label, and joins entries into
' the pipe-separated string that file dialogs take. Both parts are checked on every assignment, so
' neither can be Nothing, empty or contain the separator, which keeps each entry at exactly two
' segments. The pattern is the object's unique property value, and only changes to it raise the
' changing and changed events. FileNameSpecificationCollection stores these entries and
' concatenates their filters in enumeration order.
Imports MiraRex.Utilities.Collections

Public Class FileNameSpecification
    Implements IUniqueProperty(Of String)

#Region "Constants"
    ''' <summary>
    ''' Separates label from pattern within an entry and separates entries from each other, e.g.
    ''' "Text Files|*.txt|All|*.*", which is why neither part may contain it.
    ''' </summary>
    Public Const OpenFileFilterSeparator As Char = "|"c
#End Region

#Region "State"
    ''' <summary>
    ''' Once constructed, neither field is ever Nothing, empty or holds the separator, because every
    ''' write goes through SetValue.
    ''' </summary>
    Private mySpecification As String
    Private myFriendlyName As String
#End Region

#Region "Object construction"


    ''' <summary>
    ''' Shared validation for both fields, writing through the ByRef target. Nothing or "" throws
    ''' ArgumentNullException named after targetName, and a value containing "|" throws
    ''' ArgumentException; on either throw the field keeps its old value.
    ''' </summary>
    Private Sub SetValue( _
            ByVal value As String, _
            ByVal targetName As String, _
            ByRef target As String)
        If Not value Is Nothing AndAlso value.Length > 0 Then
            If value.IndexOf(OpenFileFilterSeparator) < 0 Then
                target = value
            Else
                Throw New ArgumentException(String.Format("{0} must not contain the character {1}.", _
                    targetName, OpenFileFilterSeparator))
            End If
        Else
            Throw New ArgumentNullException(targetName)
        End If
    End Sub

    Private Sub SetSpecification(ByVal specification As String)
        SetValue(specification, "Specification", mySpecification)
    End Sub

    Private Sub SetFriendlyName(ByVal friendlyName As String)
        SetValue(friendlyName, "FriendlyName", myFriendlyName)
    End Sub

    ''' <summary>
    ''' Specification is set before FriendlyName, so if both are invalid the exception names
    ''' Specification.
    ''' </summary>
    Public Sub New( _
            ByVal specification As String, ByVal friendlyName As String)

        SetSpecification(specification)
        SetFriendlyName(friendlyName)

    End Sub

#End Region

#Region "Properties and Events"
    ''' <summary>
    ''' Gets or sets the Specification, e.g., "*.txt"
    ''' </summary>
    Public Property Specification() As String
        Get
            Return mySpecification
        End Get
        Set(ByVal Value As String)
            ' The changing event is raised before validation and storage, so handlers see the
            ' proposed value while the old one is still in place. If SetSpecification then throws,
            ' Changed is not raised, and assigning the current value again raises nothing.
            If Value <> mySpecification Then
                OnUniquePropertyChanging(New UniquePropertyChangingEventArgs(Of String)(Value))
                SetSpecification(Value)
                OnUniquePropertyChanged(EventArgs.Empty)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the FriendlyName, e.g., "Text Files".
    ''' </summary>
    Public Property FriendlyName() As String
        Get
            Return myFriendlyName
        End Get
        Set(ByVal Value As String)
            ' Validated like the specification but raises no events, since the label is not the
            ' unique property value.
            SetFriendlyName(Value)
        End Set
    End Property

    ''' <summary>
    ''' Gets the DialogBox filter representation of this NameSpecifiation object, e.g.,
    ''' "Text Files|*.txt".
    ''' </summary>
    Public ReadOnly Property DialogBoxFilter() As String
        Get
            ' Label first, then pattern: FriendlyName "Text Files" with Specification "*.txt"
            ' gives "Text Files|*.txt".
            Return myFriendlyName & OpenFileFilterSeparator & mySpecification
        End Get
    End Property


    Protected Sub OnUniquePropertyChanged(ByVal e As EventArgs)
        If e Is Nothing Then Throw New ArgumentNullException("e")
        RaiseEvent UniquePropertyChanged(Me, e)
    End Sub

    Private Sub IUniqueProperty_OnUniquePropertyChanged(ByVal e As EventArgs) _
        Implements IUniqueProperty(Of String).OnUniquePropertyChanged
        Me.OnUniquePropertyChanged(e)
    End Sub

    Public Event UniquePropertyChanged( _
        ByVal sender As Object, _
        ByVal e As EventArgs) Implements IUniqueProperty(Of String).UniquePropertyChanged
    ''' <summary>
    ''' The pattern, not the label, is what IUniqueProperty exposes, so two entries with the same
    ''' label and different patterns report different values.
    ''' </summary>
    Public ReadOnly Property UniquePropertyValue() As String Implements IUniqueProperty(Of String).UniquePropertyValue
        Get
            Return mySpecification
        End Get
    End Property

    Protected Sub OnUniquePropertyChanging( _
        ByVal e As UniquePropertyChangingEventArgs(Of String))
        If e Is Nothing Then Throw New ArgumentNullException("e")
        RaiseEvent UniquePropertyChanging(Me, e)
    End Sub

    Private Sub IUniqueProperty_OnUniquePropertyChanging( _
        ByVal e As UniquePropertyChangingEventArgs(Of String)) _
        Implements IUniqueProperty(Of String).OnUniquePropertyChanging
        Me.OnUniquePropertyChanging(e)
    End Sub

    Public Event UniquePropertyChanging( _
        ByVal sender As Object, ByVal e As UniquePropertyChangingEventArgs(Of String)) _
        Implements IUniqueProperty(Of String).UniquePropertyChanging


#End Region

End Class

Public Class FileNameSpecificationCollection _
    : Inherits UniquePropertyItemsCollection(Of String, FileNameSpecification)

#Region "Constructors"
    ''' <summary>
    ''' checkChanges is passed unchanged to the base collection.
    ''' </summary>
    Public Sub New(ByVal checkChanges As Boolean)
        MyBase.New(checkChanges)
    End Sub

#End Region

#Region "Core implementation"

    ''' <summary>
    ''' The constructor validates both arguments, so invalid input throws before anything reaches
    ''' the collection; the new entry is returned.
    ''' </summary>
    Public Overloads Function Add(ByVal specification As String, ByVal friendlyName As String) As FileNameSpecification
        Return MyBase.Add(New FileNameSpecification(specification, friendlyName))

    End Function

    ''' <summary>
    ''' Gets the DialogBox filter representation of this collection, e.g.,
    ''' "Text Files|*.txt|MS Word Files|*.doc|All Files|*.*".
    ''' </summary>
    Public ReadOnly Property DialogBoxFilter() As String
        Get
            Dim value As New Text.StringBuilder

            ' The separator is added only between entries: ("Text Files","*.txt") then
            ' ("All","*.*") gives "Text Files|*.txt|All|*.*", and an empty collection gives an
            ' empty string.
            For Each fns As FileNameSpecification In Me
                If value.Length > 0 Then
                    value.Append(FileNameSpecification.OpenFileFilterSeparator)
                End If
                value.Append(fns.DialogBoxFilter)
            Next

            Return value.ToString
        End Get
    End Property

    Public Sub AppendAllFilesFilter()
        ' Uses the two-string Add overload, so the entry is built and validated the same way as
        ' any other.
        Me.Add("*.*", "Alle Dateien")
    End Sub

#End Region

End Class
