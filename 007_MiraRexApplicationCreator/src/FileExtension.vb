Option Strict On
Option Explicit On
Option Infer Off

Imports MiraRex.Utilities.Collections
Imports System.Text.RegularExpressions

Public Class FileExtension
    Implements IUniqueProperty(Of String)

    ''' <summary>
    ''' This length is also used to build the regular expression below, so changing it changes the
    ''' accepted lengths.
    ''' </summary>
    Public Const MaxExtensionLength As Integer = 64

    ''' <summary>
    ''' Accepted are 1 to 64 characters made of letters, digits, '-' or '_'; the hyphen after the
    ''' 0-9 range is a literal character.
    ''' </summary>
    Private Shared ReadOnly myStaticExtensionChecker As New Regex("^[a-zA-Z0-9-_]{1," & MaxExtensionLength.ToString & "}$")

    Private myExtensionWithoutDot As String = String.Empty
    ''' <summary>
    ''' Null, empty or a lone "." throw ArgumentNullException. One leading dot is stripped and the
    ''' rest is stored in lower case, so ".PNG" becomes "png". Events fire only when the stored
    ''' value actually changes: Changing carries the new value while the old one is still stored,
    ''' and Changed fires after assignment.
    ''' </summary>
    Private Sub SetExtensionInternal(ByVal [extension] As String)
        If String.IsNullOrEmpty([extension]) OrElse [extension] = "." Then Throw New ArgumentNullException("extension")
        If IsExtensionSyntaxValid([extension]) Then
            'Zulässige Erweiterung.
            If [extension].StartsWith(".") Then [extension] = [extension].Substring(1)
            Dim lowerExtension As String = [extension].ToLower
            If lowerExtension <> myExtensionWithoutDot Then
                OnUniquePropertyChanging(New UniquePropertyChangingEventArgs(Of String)(lowerExtension))
                myExtensionWithoutDot = lowerExtension
                OnUniquePropertyChanged(EventArgs.Empty)
            End If
        Else
            Throw New ArgumentException(
             "Erweiterungen müssen aus 1 - 64 Buchstaben a - z, A - Z oder Ziffern 0 - 9 bestehen.", "extension")
        End If
    End Sub

    ''' <summary>
    ''' This leaves the extension as an empty string, a value the public setters can never produce.
    ''' </summary>
    Protected Sub New()
    End Sub

    Public Sub New(ByVal extension As String)
        SetExtensionInternal(extension)
    End Sub

    ''' <summary>
    ''' Only one leading dot is stripped, so "..png" fails because '.' is not an allowed character.
    ''' </summary>
    Public Shared Function IsExtensionSyntaxValid(ByVal [extension] As String) As Boolean
        If String.IsNullOrEmpty([extension]) Then Return False
        If [extension].StartsWith(".") Then [extension] = [extension].Substring(1)
        Return myStaticExtensionChecker.IsMatch([extension])
    End Function

    ''' <summary>
    ''' Derived classes can tighten this check, but SetExtensionInternal calls only the shared
    ''' syntax check, not this method.
    ''' </summary>
    Public Overridable Function IsExtensionValid([extension] As String) As Boolean
        Return IsExtensionSyntaxValid([extension])
    End Function

    Public Property ExtensionWithoutDot As String
        Get
            Return myExtensionWithoutDot
        End Get
        Set(value As String)
            SetExtensionInternal(value)
        End Set
    End Property

    ''' <summary>
    ''' The setter accepts the extension with or without a dot, just like ExtensionWithoutDot.
    ''' </summary>
    Public Property DottedExtension As String
        Get
            Return "." & myExtensionWithoutDot
        End Get
        Set(value As String)
            SetExtensionInternal(value)
        End Set
    End Property

    Public Event UniquePropertyChanged As EventHandler Implements IUniqueProperty(Of String).UniquePropertyChanged
    Protected Sub OnUniquePropertyChanged(ByVal e As EventArgs) Implements IUniqueProperty(Of String).OnUniquePropertyChanged
        If e Is Nothing Then Throw New ArgumentNullException("e")
        RaiseEvent UniquePropertyChanged(Me, e)
    End Sub

    Public Event UniquePropertyChanging As EventHandler(Of UniquePropertyChangingEventArgs(Of String)) Implements IUniqueProperty(Of String).UniquePropertyChanging
    Protected Sub OnUniquePropertyChanging(e As UniquePropertyChangingEventArgs(Of String)) Implements IUniqueProperty(Of String).OnUniquePropertyChanging
        If e Is Nothing Then Throw New ArgumentNullException("e")
        RaiseEvent UniquePropertyChanging(Me, e)
    End Sub

    ''' <summary>
    ''' The key is the lower-case extension, so "PNG" and "png" count as duplicates in a unique
    ''' collection.
    ''' </summary>
    Public ReadOnly Property UniquePropertyValue As String Implements IUniqueProperty(Of String).UniquePropertyValue
        Get
            Return myExtensionWithoutDot
        End Get
    End Property
End Class
