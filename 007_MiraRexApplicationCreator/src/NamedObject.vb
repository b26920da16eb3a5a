Option Strict On
Option Explicit On
Option Infer Off

Imports System.Text
Imports MiraRex.Utilities
Imports MiraRex.Utilities.Collections

''' <summary>
''' A base class for a simple object that has a unique name, but no explicit key.
''' </summary>
Public Class NamedObject
    Implements INamedObject
    Implements IExcludePropertyFromDocumentation

#Region "State"
    Private myName As Identifier
    Private myFriendlyName As String
    Private myDescription As String
#End Region

#Region "Constructors"
    ''' <summary>
    ''' The name is held in an Identifier object. PrepareClone replaces it so that a clone does
    ''' not share it.
    ''' </summary>
    Public Sub New(ByVal name As String)
        myName = New Identifier(name)
    End Sub
#End Region

#Region "Object Properties"
    ''' <exclude/>
    Public Overridable Property Name() As String _
        Implements INamedObject.Name
        Get
            Return myName.Name
        End Get
        Set(ByVal Value As String)
            ' Nothing is rejected before any event is raised.
            If Value Is Nothing Then _
                Throw New ArgumentNullException("Name")

            ' Events are raised only on a real change. NameChanging fires while the old name
            ' is still stored, so a handler that throws leaves the name unchanged and
            ' NameChanged is not raised.
            If Value <> myName.Name Then
                OnNameChanging(New UniquePropertyChangingEventArgs(Of String)(Value))
                myName.Name = Value
                OnNameChanged(EventArgs.Empty)
            End If
        End Set
    End Property
    ''' <exclude/>
    Public Overridable Property FriendlyName() As String _
        Implements INamedObject.FriendlyName
        Get
            ' Falls back to Name when no friendly name is set or it is empty. As a result,
            ' ToString shows the name only once in that case.
            If myFriendlyName Is Nothing OrElse myFriendlyName.Length = 0 Then
                Return Name
            Else
                Return myFriendlyName
            End If
        End Get
        Set(ByVal Value As String)
            myFriendlyName = Value
        End Set
    End Property
    ''' <exclude/>
    Public Overridable Property Description() As String _
        Implements INamedObject.Description
        Get
            ' Never returns Nothing; an unset description reads as an empty string.
            If myDescription Is Nothing Then
                Return String.Empty
            Else
                Return myDescription
            End If
        End Get
        Set(ByVal Value As String)
            myDescription = Value
        End Set
    End Property

#End Region

#Region "Basic ICloneable implementor"
    'cloning standard implementation:
    Protected Overridable Sub PrepareClone()
        'make sure name instance will be different from source:
        myName = New Identifier(myName.Name)
    End Sub

#End Region

#Region "IUniqueProperty impl"

    ''' <summary>
    ''' Raised when Name is about to be changed.
    ''' </summary>
    Private Event NameChanging( _
        ByVal sender As Object, _
        ByVal e As UniquePropertyChangingEventArgs(Of String)) Implements IUniqueProperty(Of String).UniquePropertyChanging
    Protected Sub OnNameChanging( _
        ByVal e As UniquePropertyChangingEventArgs(Of String))
        If e Is Nothing Then Throw New ArgumentNullException("e")
        RaiseEvent NameChanging(Me, e)
    End Sub

    ''' <summary>
    ''' Explicit interface calls use the same path as the protected method, including its null
    ''' check.
    ''' </summary>
    Private Sub OnUniquePropertyChanging(ByVal e As UniquePropertyChangingEventArgs(Of String)) Implements IUniqueProperty(Of String).OnUniquePropertyChanging
        OnNameChanging(e)
    End Sub

    ''' <summary>
    ''' Raised when Name has alrady been changed.
    ''' </summary>
    Private Event NameChanged( _
        ByVal sender As Object, _
        ByVal e As EventArgs) Implements IUniqueProperty(Of String).UniquePropertyChanged

    Protected Sub OnNameChanged( _
        ByVal e As EventArgs)
        If e Is Nothing Then _
            Throw New ArgumentNullException("e")
        RaiseEvent NameChanged(Me, e)
    End Sub
    Private Sub OnUniquePropertyChanged(ByVal e As EventArgs) Implements IUniqueProperty(Of String).OnUniquePropertyChanged
        OnNameChanged(e)
    End Sub

    ''' <summary>
    ''' Name is the value that unique-property collections key this object by.
    ''' </summary>
    Public ReadOnly Property UniquePropertyValue() As String Implements IUniqueProperty(Of String).UniquePropertyValue
        Get
            Return Name
        End Get
    End Property


#End Region

#Region "Name Splitting Helper"
    ''' <summary>
    ''' Splits up a name, based on conventions in naming, into
    ''' multiple segments, e.g.,
    ''' ApplicationName -> "Application", "Name"
    ''' 'identifierName' -> "identifier", "Name"
    ''' If the identifierName is Nothing or empty, returns an empty array.
    ''' </summary>
    ''' <param name="identifierName">Holds the name to be split up.</param>
    ''' <returns>Returns a string array containing the individual segments.</returns>
    Public Shared Function SplitNameParts( _
            ByVal identifierName As String) As String()
        ' Splits where an uppercase letter follows a non-uppercase character. Runs of capitals
        ' stay together: "getHTTPResponse" gives "get", "HTTPResponse", and "XMLFile" stays
        ' one part.
        Dim results As New List(Of String)
        Dim currentPart As StringBuilder
        Dim LastCharWasNextCapital As Boolean

        If String.IsNullOrEmpty(identifierName) Then
            Return New String() {}
        Else
            currentPart = New StringBuilder
            For i As Integer = 0 To identifierName.Length - 1
                Dim c As Char = identifierName.Chars(i)
                ' Any character that is not uppercase (lowercase, digit, underscore) arms the
                ' split. For example, "a1B" gives "a1", "B".
                If Not Char.IsUpper(c) Then
                    LastCharWasNextCapital = True
                ElseIf LastCharWasNextCapital Then
                    results.Add(currentPart.ToString())
                    currentPart = New StringBuilder
                    LastCharWasNextCapital = False
                End If
                currentPart.Append(c)
            Next

            If currentPart.Length > 0 Then
                results.Add(currentPart.ToString)
            End If

        End If
        Return results.ToArray

    End Function
#End Region

#Region "Object core implementation"
    Public Overrides Function ToString() As String
        ' Example: "Customer: MiraRex.ApplicationCreator.NamedObject", or "Customer[Clients]:
        ' ..." when a different friendly name is set.
        If Name = FriendlyName Then
            Return Name & ": " & MyBase.ToString
        Else
            Return Name & "[" & FriendlyName & "]: " & MyBase.ToString()
        End If
    End Function

#End Region

#Region "IExcludeObjectFromDocumentation members"

    ''' <summary>
    ''' Any properties with name returned as True can be excluded from the PropertiesDocumentationBuilder function's output...
    ''' </summary>
    ''' <param name="propertyName">Holds the name of the property.</param>
    Public Overridable Function ExcludePropertyFromDocumentation(ByVal propertyName As String) As Boolean _
        Implements IExcludePropertyFromDocumentation.ExcludePropertyFromDocumentation
        ' These identity properties are left out of the generated property documentation.
        Return (propertyName = "Name" OrElse propertyName = "FriendlyName" OrElse propertyName = "UniquePropertyValue")
    End Function

    Public Overridable Function ExcludeFullTypeNameFromDocumentation() As Boolean Implements IExcludePropertyFromDocumentation.ExcludeFullTypeNameFromDocumentation
        Return True
    End Function
#End Region

End Class

''' <summary>
''' A base class for an object that has a Name and a relationship to a parent object of type TParent.
''' </summary>
''' <typeparam name="TParent">Denotes the type of parent.</typeparam>
Public Class ParentedNamedObject(Of TParent As Class)
    Inherits NamedObject
    Implements IParented(Of TParent)

#Region "State"
    ''' <summary>
    ''' Only one parent is allowed. Once it is set, it can only be cleared to Nothing or set
    ''' again to the same object.
    ''' </summary>
    Private myParent As TParent

#End Region

#Region "Constructors"
    Public Sub New(ByVal name As String)
        MyBase.New(name)
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets or sets the parent object that applies to this object.
    ''' </summary>
    Public Property Parent() As TParent Implements IParented(Of TParent).Parent
        Get
            Return Me.myParent
        End Get
        Set(ByVal Value As TParent)
            ' To move the object to another parent, first set Parent to Nothing, then to the
            ' new parent. Each step raises ParentChanged.
            If Not Value Is Nothing AndAlso Not Me.myParent Is Nothing Then
                'enforce single parent rule.
                If Not Value Is Me.myParent Then
                    Throw New InvalidOperationException("Parent " & _
                        "must not be set to another non-null value if the " & _
                        "current value is not null.")
                End If
            End If

            ' Assigning the current value again raises no event.
            If Not Value Is Me.myParent Then
                myParent = Value
                OnParentChanged(EventArgs.Empty)
            End If

        End Set
    End Property

    Public Event ParentChanged As EventHandler _
        Implements IParented(Of TParent).ParentChanged

    Protected Sub OnParentChanged(ByVal e As EventArgs)
        If e Is Nothing Then
            Throw New ArgumentNullException("e")
        End If
        RaiseEvent ParentChanged(Me, e)
    End Sub

    Private Sub IParented_OnParentChanged(ByVal e As EventArgs) Implements IParented(Of TParent).OnParentChanged
        Me.OnParentChanged(e)
    End Sub

#End Region

#Region "IExcludeObjectFromDocumentation members"

    ''' <summary>
    ''' Any properties with name returned as True can be excluded from the PropertiesDocumentationBuilder function's output...
    ''' </summary>
    ''' <param name="propertyName">Holds the name of the property.</param>
    Public Overloads Overrides Function ExcludePropertyFromDocumentation(ByVal propertyName As String) As Boolean
        ' Parent is also excluded, in addition to the inherited name properties.
        Return MyBase.ExcludePropertyFromDocumentation(propertyName) OrElse (propertyName = "Parent")
    End Function
#End Region

End Class
