' Holds Guid values and refuses Guid.Empty whenever the base collection accepts an item.
Imports MiraRex.Utilities.Collections

Public Class NonNullGuidCollection
    Inherits ItemCheckingCollection(Of Guid)

#Region "Constructors"
    Public Sub New()
    End Sub

#End Region

#Region "Overrides"
    ''' <summary>
    ''' Items the base rejects return False unchecked; an accepted Guid.Empty throws instead of
    ''' being rejected quietly.
    ''' </summary>
    Protected Overrides Function Validate(ByVal targetIndex As Integer, ByVal item As System.Guid) As Boolean
        If MyBase.Validate(targetIndex, item) Then
            If item = Guid.Empty Then
                Throw New InvalidOperationException( _
                    "Empty GUIDs are not allowed in this collection.")
            End If
            Return True
        Else
            Return False
        End If
    End Function
#End Region


End Class
