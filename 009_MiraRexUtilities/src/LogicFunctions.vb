''' <summary>
''' Logical helper functions. A class, not a module, so that its IIf does not clash with
''' Microsoft.VisualBasic's IIf in files that call that one unqualified.
''' </summary>
Public NotInheritable Class LogicFunctions

    Private Sub New()
    End Sub

    ''' <summary>
    ''' A typed IIf: returns truePart if condition is True, else falsePart. Both parts are
    ''' evaluated by the caller.
    ''' </summary>
    Public Shared Function IIf(Of T)(ByVal condition As Boolean, ByVal truePart As T, ByVal falsePart As T) As T
        If condition Then
            Return truePart
        Else
            Return falsePart
        End If
    End Function

End Class
