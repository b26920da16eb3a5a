Imports MiraRex.Utilities.Collections

''' <summary>
''' Values stored under unique identifier names, such as procedure parameter values or initial
''' filter values of a data overview.
''' </summary>
<Serializable()> _
Public Class IdentifierNameValuePairCollection
    Inherits UniquePropertyItemsCollection(Of String, IdentifierNameValuePair)

    Public Sub New(ByVal checkChanges As Boolean)
        MyBase.New(checkChanges)
    End Sub

    Public Overloads Function Add(ByVal identifierName As String, ByVal value As Object) As IdentifierNameValuePair
        Return Add(New IdentifierNameValuePair(identifierName, value))
    End Function

    ''' <summary>The values in the order of the pairs, as the procedure dialog reads them back by parameter index.</summary>
    Public Function GetValueArray() As Object()
        Return Me.Select(Function(pair) pair.Value).ToArray()
    End Function

End Class
