' Integer column from 0 to Integer.MaxValue that holds a row's position. It is hidden, excluded
' from searching and never editable, and it registers itself with its table when added.
Namespace FieldTypes
Public Class RowSequenceField

    Inherits IntegerField

    Public Sub New(ByVal name As String)
        MyBase.New(name, False, 0, Integer.MaxValue)
        Me.UseForSearching = False
        ' This writes through MyBase and so skips the override's check. Hidden would pass that
        ' check anyway.
        MyBase.UserInterface = UserInterfaceOption.Hidden
    End Sub

    Public Overrides Sub NotifyAddedToTable()
        MyBase.NotifyAddedToTable()
        ' The base notification runs first. Then the parent table records this field as its row
        ' sequence field, so Parent must be set by now.
        Me.Parent.SetRowSequenceField(Me)
    End Sub

    Public Overrides Property UserInterface() As UserInterfaceOption
        Get
            Return MyBase.UserInterface
        End Get
        Set(ByVal value As UserInterfaceOption)
            ' Only Editable is rejected; Hidden and any other option are stored.
            If value = UserInterfaceOption.Editable Then
                Throw New ArgumentException("UserInterface cannot be set to Editable for a RowSequenceField.")
            End If
            MyBase.UserInterface = value
        End Set
    End Property

    Public Overrides ReadOnly Property SupportsStatisticalComputations() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property IsValidForInteractiveAdHocQuery() As Boolean
        Get
            Return True
        End Get
    End Property

End Class
End Namespace
