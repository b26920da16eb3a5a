Option Strict On
Option Explicit On
Option Infer Off

Public Class ActionableFileExtension
    Inherits FileExtension

    ''' <summary>
    ''' Flag values combine bitwise, so StoreOrSave is 3 (1 Or 2) and AllActions is 7 (1 Or 2 Or 4).
    ''' </summary>
    <Flags()> Public Enum ValidActionTypes
        None = 0

        Store = 1
        Save = 2
        Launch = 4

        StoreOrSave = Store Or Save
        AllActions = Store Or Save Or Launch
    End Enum

    Private myValidActions As ValidActionTypes

    ''' <summary>
    ''' This constructor leaves myValidActions at None (0), so IsActionValid then returns True only
    ''' for None.
    ''' </summary>
    Public Sub New(ByVal [extension] As String)
        MyBase.New([extension])
    End Sub

    Public Sub New(ByVal [extension] As String,
                   ByVal validActions As ValidActionTypes)
        MyBase.New([extension])

        Me.myValidActions = validActions
    End Sub

    Public Property ValidActions As ValidActionTypes
        Get
            Return myValidActions
        End Get
        Set(value As ValidActionTypes)
            myValidActions = value
        End Set
    End Property

    ''' <summary>
    ''' The result is True only when every bit of action is set; with StoreOrSave (3), Launch (4)
    ''' gives 3 And 4 = 0, which is not 4, so False; None always gives True.
    ''' </summary>
    Public Function IsActionValid(ByVal action As ValidActionTypes) As Boolean
        Return (myValidActions And action) = action
    End Function
End Class

Public Class ActionableFileExtensionCollection
    Inherits MiraRex.Utilities.Collections.UniquePropertyItemsCollection(Of String, ActionableFileExtension)

    Public Sub New(ByVal checkChanges As Boolean)
        MyBase.New(checkChanges)
    End Sub
End Class
