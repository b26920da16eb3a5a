''' <summary>
''' Compares two IPreferredOrder objects based on their preferred order value.
''' </summary>
Public Class PreferredOrderComparer
    Implements System.Collections.Generic.IComparer(Of IPreferredOrder)
#Region "IComparer(Of IPreferredOrder) Members"

    Public Overloads Function Compare( _
        ByVal x As IPreferredOrder, ByVal y As IPreferredOrder) As Integer _
        Implements System.Collections.Generic.IComparer(Of IPreferredOrder).Compare

        ' Lower PreferredOrder values sort first. Equal values compare as 0, so the sort
        ' decides their relative order.
        Return x.PreferredOrder.CompareTo(y.PreferredOrder)

    End Function
#End Region
End Class
